Imports Microsoft.Win32

''' <summary>
''' Registry and command helpers the tweaks share. Like RegistryTweakBase's helpers, the registry
''' ones swallow registry errors.
''' </summary>
Public Module SystemTweakHelper
    Public Sub SetRegistryValue(ByVal root As RegistryKey, ByVal subKey As String, ByVal name As String, ByVal value As Object, ByVal kind As RegistryValueKind)
        Try
            ' Windows stores a number given for a text kind as its text; Mono refuses it.
            If kind = RegistryValueKind.String OrElse kind = RegistryValueKind.ExpandString Then value = Convert.ToString(value)
            root.CreateSubKey(subKey).SetValue(name, value, kind)
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' The stored value, or defaultValue when the key or the value is missing.
    ''' </summary>
    Public Function GetRegistryValueOrDefault(ByVal root As RegistryKey, ByVal subKey As String, ByVal name As String, ByVal defaultValue As Object) As Object
        Try
            Dim key As RegistryKey = root.OpenSubKey(subKey)
            If key Is Nothing Then Return defaultValue
            Return key.GetValue(name, defaultValue)
        Catch
            Return defaultValue
        End Try
    End Function

    ''' <summary>
    ''' defaultValue when the value is missing, else whether the stored value differs from value.
    ''' </summary>
    Public Function IsRegistryValueMatch(ByVal root As RegistryKey, ByVal subKey As String, ByVal name As String, ByVal value As Object, ByVal defaultValue As Boolean) As Boolean
        Dim stored As Object = GetRegistryValueOrDefault(root, subKey, name, Nothing)
        If stored Is Nothing Then Return defaultValue
        Return Not stored.Equals(value)
    End Function

    Public Sub DeleteRegistryValue(ByVal root As RegistryKey, ByVal subKey As String, ByVal name As String)
        Try
            Dim key As RegistryKey = root.OpenSubKey(subKey, True)
            If key IsNot Nothing Then key.DeleteValue(name, False)
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Deletes the key with its subtree; an empty path names no subkey, and the root stays.
    ''' </summary>
    Public Sub DeleteRegistryKey(ByVal root As RegistryKey, ByVal subKey As String)
        Try
            If subKey <> "" Then root.DeleteSubKeyTree(subKey)
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Copies the key's subtree to its new name, then deletes the old one.
    ''' </summary>
    Public Sub MoveRegistryKey(ByVal root As RegistryKey, ByVal fromKey As String, ByVal toKey As String)
        Try
            Dim source As RegistryKey = root.OpenSubKey(fromKey)
            If source Is Nothing OrElse fromKey = "" Then Return
            CopyKey(source, root.CreateSubKey(toKey))
            DeleteRegistryKey(root, fromKey)
        Catch
        End Try
    End Sub

    Private Sub CopyKey(ByVal source As RegistryKey, ByVal target As RegistryKey)
        For Each name As String In source.GetValueNames()
            target.SetValue(name, source.GetValue(name, Nothing, RegistryValueOptions.DoNotExpandEnvironmentNames), source.GetValueKind(name))
        Next
        For Each child As String In source.GetSubKeyNames()
            CopyKey(source.OpenSubKey(child), target.CreateSubKey(child))
        Next
    End Sub

    ''' <summary>
    ''' Runs the command line through cmd.exe /c with no window, and waits for it.
    ''' </summary>
    Public Sub RunHiddenCommand(ByVal command As String)
        Dim info As New ProcessStartInfo("cmd.exe", "/c " & command)
        info.UseShellExecute = False
        info.CreateNoWindow = True
        info.WindowStyle = ProcessWindowStyle.Hidden
        Process.Start(info).WaitForExit()
    End Sub
End Module
