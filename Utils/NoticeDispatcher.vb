''' <summary>
''' Broadcasts notices, plain text, flush and print requests to every IMessageSink in one shared
''' static list. Each broadcast runs its whole loop inside one Try, so an exception from one sink
''' stops delivery to the sinks after it and is only logged.
''' </summary>
Public Class NoticeDispatcher

    Public Shared Sub Publish(ByVal notice As NoticeItem)
        Try
            For Each sink As IMessageSink In m_sinks
                sink.Send(notice)
            Next
        Catch exc As Exception
            LogToEventLog(exc)
        End Try
    End Sub

    Public Shared Sub PublishText(ByVal sText As String)
        Try
            For Each sink As IMessageSink In m_sinks
                sink.Send(sText)
            Next
        Catch exc As Exception
            LogToEventLog(exc)
        End Try
    End Sub
    Public Shared Sub RefreshAll()
        Try
            For Each sink As IMessageSink In m_sinks
                sink.Flush()
            Next
        Catch exc As Exception
            LogToEventLog(exc)
        End Try
    End Sub
    Public Shared Sub Subscribe(ByVal sink As IMessageSink)
        Try
            ' Add does not check for duplicates, so a sink subscribed twice receives every message
            ' twice.
            m_sinks.Add(sink)
        Catch exc As Exception
            LogToEventLog(exc)
        End Try
    End Sub
    Public Shared Sub Unsubscribe(ByVal sink As IMessageSink)
        Try
            ' Remove drops only the first matching entry and does nothing if the sink was never
            ' added.
            m_sinks.Remove(sink)
        Catch exc As Exception
            LogToEventLog(exc)
        End Try
    End Sub
    Public Shared Sub Dismiss(ByVal sText As String)
        Try
            For Each sink As IMessageSink In m_sinks
                sink.Print(sText)
            Next
        Catch exc As Exception
            LogToEventLog(exc)
        End Try
    End Sub
    Private Shared ReadOnly m_sinks As New List(Of IMessageSink)()
End Class
