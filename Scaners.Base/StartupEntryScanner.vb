Imports Microsoft.Win32

''' <summary>
''' Checks the values of two LocalMachine keys with the same logic, one after the other; Execute
''' runs this through Stop.
''' </summary>
Public Class StartupEntryScanner
    Inherits RegistryEntryBase

    Protected Overrides Sub Execute()
        [Stop]()
    End Sub

    ''' <summary>
    ''' For each value, empty data is reported outright. Otherwise the data is taken as a folder and
    ''' the value name as an entry in it, and the joined path is reported if StartupPathChecker
    ''' flags it. The entry stores the data, not the joined path.
    ''' </summary>
    Public Sub [Stop]()
        SetStatus(StringDecryptor.Decode("", 6))
        CheckCancelled()
        Try
            _rootKey = Registry.LocalMachine.OpenSubKey(StringDecryptor.Decode("", 8))
            If _rootKey IsNot Nothing Then
                For Each valueName As String In _rootKey.GetValueNames()
                    _baseKeyName = valueName
                    SetStatus(StringDecryptor.Decode("", 1) & _baseKeyName)
                    CheckCancelled()
                    Try
                        Dim value As String = CStr(_rootKey.GetValue(_baseKeyName, ""))
                        Dim fullPath As String
                        ' Empty data, including a missing value read through the default, is
                        ' reported at once without a path check.
                        If value = "" Then
                            AddEntry(StringDecryptor.Decode("", 4), StringDecryptor.Decode("", 8), _baseKeyName, "", StringDecryptor.Decode("", 3))
                        Else
                            ' When the data already ends with the stored suffix, the name is
                            ' appended directly. Otherwise a stored separator is inserted between
                            ' data and name.
                            If value.EndsWith(StringDecryptor.Decode("", 0)) Then
                                fullPath = value & _baseKeyName
                            Else
                                fullPath = value & StringDecryptor.Decode("", 4) & _baseKeyName
                            End If
                            If StartupPathChecker.IsUnsafeStartupPath(fullPath) Then
                                AddEntry(StringDecryptor.Decode("", 7), StringDecryptor.Decode("", 6), _baseKeyName, value, StringDecryptor.Decode("", 5))
                            End If
                        End If
                    Catch ex As AbortException
                        Throw
                    Catch ex As Exception
                        ErrorLogger.LogToEventLog(ex)
                    End Try
                Next
                _rootKey.Close()
            End If
        Catch ex As AbortException
            Throw
        Catch ex As Exception
            ErrorLogger.LogToEventLog(ex)
        End Try

        ' Second pass over another key. It has its own Try, so it runs even if the first pass
        ' failed, and it reassigns the shared _rootKey.
        Try
            _rootKey = Registry.LocalMachine.OpenSubKey(StringDecryptor.Decode("", 0))
            If _rootKey IsNot Nothing Then
                For Each valueName As String In _rootKey.GetValueNames()
                    _baseKeyName = valueName
                    SetStatus(StringDecryptor.Decode("", 8) & _baseKeyName)
                    CheckCancelled()
                    Try
                        Dim value As String = CStr(_rootKey.GetValue(_baseKeyName, ""))
                        Dim fullPath As String
                        If value = "" Then
                            AddEntry(StringDecryptor.Decode("", 0), StringDecryptor.Decode("", 3), _baseKeyName, "", StringDecryptor.Decode("", 1))
                        Else
                            If value.EndsWith(StringDecryptor.Decode("", 4)) Then
                                fullPath = value & _baseKeyName
                            Else
                                fullPath = value & StringDecryptor.Decode("", 3) & _baseKeyName
                            End If
                            ' Same join-and-check rule as the first pass, with its own stored
                            ' suffix and separator.
                            If StartupPathChecker.IsUnsafeStartupPath(fullPath) Then
                                AddEntry(StringDecryptor.Decode("", 4), StringDecryptor.Decode("", 3), _baseKeyName, value, StringDecryptor.Decode("", 4))
                            End If
                        End If
                    Catch ex As AbortException
                        Throw
                    Catch ex As Exception
                        ErrorLogger.LogToEventLog(ex)
                    End Try
                Next
                _rootKey.Close()
            End If
        Catch ex As AbortException
            Throw
        Catch ex As Exception
            ErrorLogger.LogToEventLog(ex)
        End Try
    End Sub
End Class
