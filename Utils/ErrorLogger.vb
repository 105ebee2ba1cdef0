Imports System.IO
Imports Localizator

Public Module ErrorLogger
    Private m_ApplicationName As String
    Private m_LogFilePath As String
    ''' <summary>
    ''' This must run before anything is logged: with no path set, the StreamWriter constructor
    ''' throws and AppendToLog drops the message without a word.
    ''' </summary>
    Public Sub ConfigureLog(ByVal sApplicationName As String, ByVal sLogFilePath As String)
        m_ApplicationName = sApplicationName
        m_LogFilePath = sLogFilePath
    End Sub
    Public Sub LogToEventLog(ByVal exc As Exception)
        Try
            'just do nothing if it's just a "can be ignored" situation
            If TypeOf exc Is System.Security.SecurityException OrElse TypeOf exc Is IOException Then
                ' Security and I/O exceptions return before either log is written, so they leave
                ' no record at all.
                Return
            End If
            ' If writing the event log entry throws, the empty Catch also skips LogMessage, so the
            ' file gets nothing either.
            EventLog.WriteEntry(m_ApplicationName, exc.ToString(), EventLogEntryType.Error)
            LogMessage(exc.ToString())
        Catch

        End Try
    End Sub
    Public Sub LogMessage(ByVal sMessage As String)
        AppendToLog(sMessage, True)
    End Sub
    Public Sub AppendToLog(ByVal sMessage As String, ByVal bInSentence As Boolean)
        ' Locking on the module's type object serialises appends from all threads, so entries from
        ' concurrent calls don't interleave in the file.
        SyncLock GetType(ErrorLogger)
            Try
                Using writer As New StreamWriter(m_LogFilePath, True)
                    ' The explicit newline after the message, plus WriteLine's own newline, leaves
                    ' a blank line between entries.
                    writer.WriteLine("[{0}] - {1}{2}", DateTime.Now, sMessage, Environment.NewLine)
                End Using
            Catch
                ' There is no reason to not throw an exception because we were not 
                ' able to log information. We should execute without logging then 
                ' throwing an exception. 
            End Try
        End SyncLock
    End Sub
    Public Sub ReportError(ByVal exc As Exception)
        ShowErrorDialog(Nothing, exc)
    End Sub
    ''' <summary>
    ''' Errors are sorted in this order: a NullReferenceException from one list-view image lookup is
    ''' ignored, an ApplicationException gets only a message box and no log, and everything else is
    ''' logged to the file and offered as a report.
    ''' </summary>
    Public Sub ShowErrorDialog(ByVal sMessage As String, ByVal exc As Exception)
        Try
            'just do nothing if it's just a "can be ignored" situation
            If TypeOf exc Is NullReferenceException AndAlso exc.ToString().Contains("SCIDefaultListViewColumn.GetSelectImage") Then
                Return
            End If
            If (TypeOf exc Is ApplicationException) Then
                MessageBox.Show(exc.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return
            End If

            Dim reportDlg As _
                New ErrorReportForm(m_ApplicationName, exc, exc.Message)
            LogMessage(exc.ToString())

            ' When sMessage is Nothing, as it is from ReportError, the exception's message fills
            ' {0}; {1} is the newline.
            Dim sInfo As String = String.Format( _
                SG.Tr("An unexpected error has occured:{1}{0}{1}{1}Do want to send a report on this error?", 2548), _
                If(sMessage, exc.Message), Environment.NewLine)
            If (MessageBox.Show(sInfo, m_ApplicationName, MessageBoxButtons.YesNo, MessageBoxIcon.Error) = DialogResult.Yes) Then
                reportDlg.ShowDialog()
            End If
            reportDlg.Dispose()
        Catch
        End Try
    End Sub
    Public Sub Suppress(ByVal exc As Exception)
    End Sub
    Public Sub SuppressWithFlag(ByVal exc As Exception, ByVal bDsetFSLPHaveBug As Boolean)
    End Sub
End Module
