Imports System.IO
Imports System.Text

''' <summary>
''' A shortcut (.lnk) file, read as the Shell Link format: FromPath is the target that the link
''' info's local base path and common path suffix give, or Nothing when the file holds no link info.
''' </summary>
Public Class ShortcutFile
    Private Const HasLinkTargetIDList As Integer = 1
    Private Const HasLinkInfo As Integer = 2
    Private Const HeaderSize As Integer = &H4C

    Private ReadOnly _fromPath As String

    Public Sub New(ByVal path As String)
        Dim data As Byte() = File.ReadAllBytes(path)
        Dim flags As Integer = BitConverter.ToInt32(data, &H14)
        Dim offset As Integer = HeaderSize
        If (flags And HasLinkTargetIDList) <> 0 Then offset += 2 + BitConverter.ToUInt16(data, offset)
        If (flags And HasLinkInfo) = 0 Then Return
        Dim basePath As Integer = BitConverter.ToInt32(data, offset + &H10)
        Dim suffix As Integer = BitConverter.ToInt32(data, offset + &H18)
        _fromPath = ReadAnsi(data, offset + basePath) & ReadAnsi(data, offset + suffix)
    End Sub

    Private Shared Function ReadAnsi(ByVal data As Byte(), ByVal start As Integer) As String
        Dim finish As Integer = Array.IndexOf(data, CByte(0), start)
        Return Encoding.Default.GetString(data, start, finish - start)
    End Function

    Public ReadOnly Property FromPath As String
        Get
            Return _fromPath
        End Get
    End Property
End Class
