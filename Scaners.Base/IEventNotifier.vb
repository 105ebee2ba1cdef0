''' <summary>
''' Contract for a job that can run on its own thread and raises progress, status and finish events.
''' </summary>
Public Interface IEventNotifier(Of T As EventArgs)
    Sub Notify()
    Sub Run(ByVal runInThread As Boolean)
    Property IsRunning As Boolean
    ReadOnly Property Status As String
    Event ProgressChanged As EventHandler(Of T)
    Event Finished As EventHandler
    Event StatusChanged As EventHandler
End Interface
