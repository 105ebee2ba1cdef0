Imports System.Collections.Generic
Imports Microsoft.Win32

''' <summary>
''' Open must run first: until then the cache is Nothing, so every read falls back to its default
''' and every write is dropped by the catch blocks.
''' </summary>
Public Class RegistrySettings
    ''' <summary>
    ''' One cache serves both keys and is filled on every read and write, so while it exists each
    ''' name is read from the registry at most once.
    ''' </summary>
    Private Shared m_dictionary As Dictionary(Of String, Object)
    Private Shared m_regkeyUser As RegistryKey
    Private Shared m_regkeyClassesRoot As RegistryKey

    ''' <summary>
    ''' The user key is HKCU\Software\company\application and the class key is the GUID in braces
    ''' under HKCR; because the cache is made first, a failure creating the class key still leaves
    ''' user settings working.
    ''' </summary>
    Public Shared Sub Open(ByVal sCompanyName As String, ByVal sApplicationName As String, ByVal appId As Guid)
        Try
            m_dictionary = New Dictionary(Of String, Object)()
            m_regkeyUser = Registry.CurrentUser.CreateSubKey("Software\" + sCompanyName + "\" + sApplicationName)
            m_regkeyClassesRoot = Registry.ClassesRoot.CreateSubKey(String.Format("{{{0}}}", appId))
        Catch exc As Exception
            LogToEventLog(exc)
        End Try
    End Sub

    'in HKEY_CURRENT_USER
    Public Shared Function GetValue(Of T)(ByVal sGroup As String, ByVal defaultValue As T) As T
        Return GetValue(m_regkeyUser, sGroup, defaultValue)
    End Function

    Public Shared Sub SetValue(Of T)(ByVal sGroup As String, ByVal value As T)
        SetValue(m_regkeyUser, sGroup, value)
    End Sub

    'in HKEY_Classes_root
    Public Shared Sub SetClassValue(Of T)(ByVal sGroup As String, ByVal value As T)
        Try
            ' The value name is sGroup's hash code as text, so reading the value back in a later
            ' run needs GetHashCode to give the same number there.
            SetValue(m_regkeyClassesRoot, sGroup.GetHashCode().ToString(), value)
        Catch exc As Exception
            Suppress(exc)
        End Try
    End Sub
    Public Shared Function GetClassValue(Of T)(ByVal sGroup As String, ByVal defaultValue As T) As T
        Try
            Return GetValue(m_regkeyClassesRoot, sGroup.GetHashCode().ToString(), defaultValue)
        Catch exc As Exception
            Suppress(exc)
            Return defaultValue
        End Try
    End Function



    Private Shared Sub SetValue(Of T)(ByVal regkey As RegistryKey, ByVal sGroup As String, ByVal value As T)
        Try
            ' The cache is set before the write, so a write that fails keeps the new value in
            ' memory only.
            m_dictionary(sGroup) = value

            If TypeOf value Is Color Then
                ' Colors are written as "#FF" followed by the ARGB integer, so red (-65536)
                ' becomes "#FF-65536", which StringToColor reads back from index 3.
                regkey.SetValue(sGroup, ColorToString(DirectCast(Convert.ChangeType(value, GetType(Color)), Color)))
            ElseIf TypeOf value Is Size Then
                regkey.SetValue(sGroup, SizeToString(DirectCast(Convert.ChangeType(value, GetType(Size)), Size)))
            ElseIf TypeOf value Is Point Then
                regkey.SetValue(sGroup, PointToString(DirectCast(Convert.ChangeType(value, GetType(Point)), Point)))
            ElseIf TypeOf value Is [Enum] Then
                ' Enums are written as their Int32 value and come back through the Integer branch.
                regkey.SetValue(sGroup, Convert.ToInt32(value))
            Else
                ' RegistryKey.SetValue keeps an Integer as a DWORD and a String as text, and
                ' writes other types such as Boolean as their ToString text, which the final
                ' ChangeType parses back.
                regkey.SetValue(sGroup, value)
            End If
        Catch exc As Exception
            Suppress(exc)
        End Try
    End Sub
    Private Shared Function GetValue(Of T)(ByVal regkey As RegistryKey, ByVal sGroup As String, ByVal defaultValue As T) As T
        Try

            Dim cached As Object
            ' A cached value of a type other than T makes DirectCast throw, and the catch then
            ' replaces it with defaultValue.
            If m_dictionary.TryGetValue(sGroup, cached) Then
                Return DirectCast(cached, T)
            End If
            ' Passing defaultValue here makes a missing value come back as the default itself, so
            ' Nothing appears only when that default is Nothing.
            Dim stored As Object = regkey.GetValue(sGroup, defaultValue)
            If stored Is Nothing Then
                m_dictionary(sGroup) = defaultValue
                Return defaultValue
            End If
            If TypeOf stored Is Integer Then
                m_dictionary(sGroup) = stored
                Return DirectCast(stored, T)
            End If
            If TypeOf stored Is String AndAlso DirectCast(stored, String).StartsWith("size") Then
                Dim s As Size = StringToSize(DirectCast(stored, String))
                m_dictionary(sGroup) = s
                Return DirectCast(Convert.ChangeType(s, GetType(T)), T)
            End If
            If TypeOf stored Is String AndAlso DirectCast(stored, String).StartsWith("[p=") Then
                Dim s As Point = StringToPoint(DirectCast(stored, String))
                m_dictionary(sGroup) = s
                Return DirectCast(Convert.ChangeType(s, GetType(T)), T)
            End If
            If TypeOf stored Is String AndAlso DirectCast(stored, String).StartsWith("#FF") Then
                Dim defColor As Color = StringToColor(DirectCast(stored, String))
                m_dictionary(sGroup) = defColor
                Return DirectCast(Convert.ChangeType(defColor, GetType(T)), T)
            End If
            ' strange trick to be able to convert everything to T
            m_dictionary(sGroup) = Convert.ChangeType(stored, GetType(T))
            ' ChangeType parses text such as "True" or "15" into T; text that does not parse
            ' throws into the catch.
            Return DirectCast(Convert.ChangeType(stored, GetType(T)), T)
        Catch exc As Exception
            Suppress(exc)
            ' The guard covers a read before Open, when the exception came from the cache being
            ' Nothing.
            If m_dictionary IsNot Nothing AndAlso sGroup IsNot Nothing Then
                m_dictionary(sGroup) = defaultValue
            End If
            Return defaultValue
        End Try
    End Function
    Private Shared Function StringToColor(ByVal sColor As String) As Color
        Return Color.FromArgb(Convert.ToInt32(sColor.Substring(3, sColor.Length - 3)))
    End Function
    Private Shared Function ColorToString(ByVal defColor As Color) As String
        Return String.Concat("#FF", defColor.ToArgb())
    End Function
    Private Shared Function PointToString(ByVal pos As Point) As String
        Return String.Format("[p={0},y={1}]", pos.X, pos.Y)
    End Function
    Private Shared Function SizeToString(ByVal size As Size) As String
        Return String.Format("size[w={0},h={1}]", size.Width, size.Height)
    End Function
    Private Shared Function StringToPoint(ByVal sValue As String) As Point
        ' For "[p=10,y=20]", X is the text from index 3 up to the comma, "10", and Y is the text
        ' after the last "=" without the closing bracket, "20".
        Dim sPos As String = sValue.Substring(3, sValue.IndexOf(","c) - 3)
        Dim iPos As Integer = Convert.ToInt32(sPos)
        Dim sPosY As String = sValue.Substring(sValue.LastIndexOf("="c) + 1, sValue.Length - sValue.LastIndexOf("="c) - 2)
        Dim iPosY As Integer = Convert.ToInt32(sPosY)

        Return New Point(iPos, iPosY)
    End Function
    Private Shared Function StringToSize(ByVal sSize As String) As Size
        ' For "size[w=3,h=4]", the width starts after "size[w=" at index 7 and the height is read
        ' like Y in StringToPoint, giving 3 by 4.
        Dim sPos As String = sSize.Substring(7, sSize.IndexOf(","c) - 7)
        Dim iPos As Integer = Convert.ToInt32(sPos)
        Dim sPosY As String = sSize.Substring(sSize.LastIndexOf("="c) + 1, sSize.Length - sSize.LastIndexOf("="c) - 2)
        Dim iPosY As Integer = Convert.ToInt32(sPosY)

        Return New Size(iPos, iPosY)
    End Function
    Public Shared Sub FlushAll()
        Registry.ClassesRoot.Flush()

        Registry.CurrentConfig.Flush()
        Registry.CurrentUser.Flush()
        Registry.PerformanceData.Flush()
        Registry.LocalMachine.Flush()
        Registry.PerformanceData.Flush()
        Registry.Users.Flush()
    End Sub
End Class
