Public Interface IEventNotifier(Of T As EventArgs)
    Sub Notify()
End Interface
