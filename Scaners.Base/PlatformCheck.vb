Imports Microsoft.Win32

Public Module PlatformCheck
    ''' <summary>
    ''' Whether the key exists under HKEY_LOCAL_MACHINE.
    ''' </summary>
    Public Function CheckRegistryKey(ByVal keyPath As String) As Boolean
        Using key As RegistryKey = Registry.LocalMachine.OpenSubKey(keyPath)
            Return key IsNot Nothing
        End Using
    End Function
End Module
