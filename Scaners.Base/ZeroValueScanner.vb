Imports Microsoft.Win32

Public Class ZeroValueScanner
    Inherits RegistryEntryBase

    ''' <summary>
    ''' Execute does all its work through [Stop], so calling Execute runs the registry scan below.
    ''' </summary>
    Protected Overrides Sub Execute()
        [Stop]()
    End Sub

    Public Sub [Stop]()
        SetStatus(StringDecryptor.Decode("", 0))
        CheckCancelled()
        Try
            ' The key is opened for writing; if it does not exist, OpenSubKey returns Nothing and
            ' the scan ends without adding any entry.
            _rootKey = Registry.LocalMachine.OpenSubKey(StringDecryptor.Decode("", 6), True)
            If _rootKey IsNot Nothing Then
                For Each valueName As String In _rootKey.GetValueNames()
                    _baseKeyName = valueName
                    SetStatus(StringDecryptor.Decode("", 8) & _baseKeyName)
                    CheckCancelled()
                    Try
                        ' The unsafe-path test looks at the value name, not its data; only when
                        ' that test fails is the data converted with CDbl, and text that does not
                        ' convert throws into the inner Catch.
                        _subKeyName = CStr(_rootKey.GetValue(_baseKeyName, ""))
                        If StartupPathChecker.IsUnsafeStartupPath(_baseKeyName) Then
                            AddEntry(StringDecryptor.Decode("", 3), StringDecryptor.Decode("", 4), _baseKeyName, _subKeyName, _
                                     Localizator.SG.Tr(Localizator.SG.Tr(StringDecryptor.Decode("", 1), 2228), 2228), StringDecryptor.Decode("", 6))
                        ElseIf CDbl(_subKeyName) = 0 Then
                            ' Data that converts to zero is reported with 0 as its shown value,
                            ' whatever its exact text was.
                            AddEntry(StringDecryptor.Decode("", 7), StringDecryptor.Decode("", 4), _baseKeyName, "0", _
                                     Localizator.SG.Tr(Localizator.SG.Tr(StringDecryptor.Decode("", 6), 2228), 2228), StringDecryptor.Decode("", 6))
                        End If
                    Catch ex As AbortException
                        ' AbortException is rethrown before the general Catch, so cancelling stops
                        ' the whole scan; any other failure on one value is logged and the loop
                        ' moves on to the next value.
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
