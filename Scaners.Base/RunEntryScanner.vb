Imports System.IO
Imports Microsoft.Win32

''' <summary>
''' Checks each value in one LocalMachine key; Execute calls Stop, which does all the work.
''' </summary>
Public Class RunEntryScanner
    Inherits RegistryEntryBase

    Protected Overrides Sub Execute()
        [Stop]()
    End Sub

    ''' <summary>
    ''' Reads every value as a string, with a missing value becoming empty. The value is reported if
    ''' it is an unsafe startup path as written. Otherwise it is retried with the parent of the
    ''' system folder and a stored separator prepended, so a relative value is tested against that
    ''' directory. A value that fails is logged and skipped.
    ''' </summary>
    Public Sub [Stop]()
        SetStatus(StringDecryptor.Decode("", 6))
        CheckCancelled()
        Try
            _rootKey = Registry.LocalMachine.OpenSubKey(StringDecryptor.Decode("", 5))
            If _rootKey IsNot Nothing Then
                For Each valueName As String In _rootKey.GetValueNames()
                    _baseKeyName = valueName
                    SetStatus(StringDecryptor.Decode("", 2) & _baseKeyName)
                    CheckCancelled()
                    Try
                        Dim value As String = CStr(_rootKey.GetValue(_baseKeyName, ""))
                        If StartupPathChecker.IsUnsafeStartupPath(value) Then
                            AddEntry(StringDecryptor.Decode("", 7), StringDecryptor.Decode("", 4), _baseKeyName, value, StringDecryptor.Decode("", 6))
                        ElseIf StartupPathChecker.IsUnsafeStartupPath(String.Concat(Directory.GetParent(Environment.GetFolderPath(Environment.SpecialFolder.System)), StringDecryptor.Decode("", 3), value)) Then
                            AddEntry(StringDecryptor.Decode("", 1), StringDecryptor.Decode("", 1), _baseKeyName, value, StringDecryptor.Decode("", 0))
                        End If
                    Catch ex As AbortException
                        Throw
                    Catch ex As Exception
                        ErrorLogger.LogToEventLog(ex)
                    End Try
                Next
            End If
        Catch ex As AbortException
            Throw
        Catch ex As Exception
            ErrorLogger.LogToEventLog(ex)
        End Try
    End Sub
End Class
