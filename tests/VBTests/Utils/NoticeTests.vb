Imports System.Net
Imports System.Net.Sockets
Imports System.Threading
Imports Utils

Public Class NoticeTests
    ''' <summary>
    ''' Prefixes each call with its kind, so one list records both which member was called and the
    ''' order.
    ''' </summary>
    Private Class RecordingSink
        Implements IMessageSink
        Public ReadOnly Seen As New List(Of String)()

        Public Sub Send(ByVal item As NoticeItem) Implements IMessageSink.Send
            Seen.Add("notice " & item.Title)
        End Sub
        Public Sub Send(ByVal message As String) Implements IMessageSink.Send
            Seen.Add("text " & message)
        End Sub
        Public Sub Print(ByVal message As String) Implements IMessageSink.Print
            Seen.Add("dismiss " & message)
        End Sub
        Public Sub Flush() Implements IMessageSink.Flush
            Seen.Add("flush")
        End Sub
    End Class

    <Test>
    Public Sub DispatcherReachesSubscribedSinksOnly()
        Dim sink As New RecordingSink()
        ' Publish goes to Send(NoticeItem), PublishText to Send(String), RefreshAll to Flush and
        ' Dismiss to Print; after Unsubscribe, "after" never arrives.
        NoticeDispatcher.Subscribe(sink)
        NoticeDispatcher.Publish(New NoticeItem("Update", LogLevel.Info, "", "details"))
        NoticeDispatcher.PublishText("scan done")
        NoticeDispatcher.RefreshAll()
        NoticeDispatcher.Dismiss("Update")
        NoticeDispatcher.Unsubscribe(sink)
        NoticeDispatcher.PublishText("after")
        Assert.AreEqual({"notice Update", "text scan done", "flush", "dismiss Update"}, sink.Seen)
    End Sub

    <Test>
    Public Sub ComparerPutsTheHigherLevelFirst()
        Dim notices As New List(Of NoticeItem) From {
            New NoticeItem("info", LogLevel.Info, "", ""),
            New NoticeItem("debug", LogLevel.Debug, "", ""),
            New NoticeItem("error", LogLevel.ErrorLevel, "", "")}
        notices.Sort(New NoticePriorityComparer())
        ' The sort gives Debug, then Info, then ErrorLevel.
        Assert.AreEqual({"debug", "info", "error"}, notices.ConvertAll(Function(n) n.Title))
        ' Equal items compare as 0.
        Assert.AreEqual(0, New NoticePriorityComparer().Compare(notices(0), notices(0)))
    End Sub

    ' Serves one feed on 127.0.0.1 and returns the address; requests counts what was asked for.
    Private Function ServeFeed(ByVal feed As String, ByVal requests As List(Of String)) As String
        ' Binding port 0 lets the system choose a free port, which is read and released for
        ' HttpListener to take.
        Dim probe As New TcpListener(IPAddress.Loopback, 0)
        probe.Start()
        Dim port As Integer = DirectCast(probe.LocalEndpoint, IPEndPoint).Port
        probe.Stop()
        Dim prefix As String = "http://127.0.0.1:" & port & "/"
        Dim listener As New HttpListener()
        listener.Prefixes.Add(prefix)
        listener.Start()
        ' Answers exactly one request, then stops the listener, so each ServeFeed call serves a
        ' single fetch.
        Dim server As New Thread(Sub()
                                     Dim context As HttpListenerContext = listener.GetContext()
                                     SyncLock requests
                                         requests.Add(context.Request.Url.AbsolutePath)
                                     End SyncLock
                                     Dim body As Byte() = Text.Encoding.ASCII.GetBytes(feed)
                                     ' Disabling keep-alive and setting the length lets the client
                                     ' read the whole body and see the connection close.
                                     context.Response.KeepAlive = False
                                     context.Response.ContentLength64 = body.Length
                                     context.Response.OutputStream.Write(body, 0, body.Length)
                                     context.Response.Close()
                                     listener.Stop()
                                 End Sub)
        ' A background thread cannot keep the test process alive if no request ever comes.
        server.IsBackground = True
        server.Start()
        Return prefix & "feed.xml"
    End Function

    <Test>
    Public Sub UpdateCheckerReadsTheFeedAndLogsWhatItCannotUse()
        Dim log As String = Path.GetFullPath("updates.log")
        ErrorLogger.ConfigureLog("Tests", log)
        Dim requests As New List(Of String)()

        ' Only a comment: nothing to read, nothing logged.
        Call New UpdateChecker("Toolkit", False, "stable", ServeFeed("<updates><!-- none --></updates>", requests), 100, "x86").CheckForUpdates()
        ' No log file is created when the feed has nothing to read.
        Assert.IsFalse(File.Exists(log))

        ' An entry: its element names are hidden strings that this build cannot look up, so reading
        ' it fails and the checker logs the error instead of publishing a notice.
        Dim feed As String = "<updates><update><title>New</title><priority>3</priority></update></updates>"
        Call New UpdateChecker("Toolkit", False, "stable", ServeFeed(feed, requests), 100, "x86").CheckForUpdates()
        ' Each checker fetched the feed once at its path.
        Assert.AreEqual({"/feed.xml", "/feed.xml"}, requests)
        StringAssert.Contains("Error:System.NullReferenceException", File.ReadAllText(log))
    End Sub

    <Test>
    Public Sub ErrorLoggerAppendsTimestampedLinesAndSkipsIOErrors()
        Dim log As String = Path.GetFullPath("errors.log")
        ErrorLogger.ConfigureLog("Tests", log)
        ErrorLogger.LogMessage("first")
        ' An IOException is left out of the log while other exceptions are written with type and
        ' message; every line starts with a bracketed timestamp.
        ErrorLogger.LogToEventLog(New InvalidOperationException("boom"))
        ErrorLogger.LogToEventLog(New IOException("disk gone"))
        Dim text As String = File.ReadAllText(log)
        StringAssert.IsMatch("^\[[^\]]+\] - first", text)
        StringAssert.Contains("System.InvalidOperationException: boom", text)
        StringAssert.DoesNotContain("disk gone", text)
    End Sub
End Class
