''' <summary>
''' Contract for a message destination that accepts notice items or plain text and can be flushed.
''' </summary>
Public Interface IMessageSink
    Sub Send(ByVal item As NoticeItem)

    Sub Send(ByVal message As String)

    Sub Print(ByVal message As String)

    Sub Flush()
End Interface
