Imports System.Runtime.InteropServices

''' <summary>
''' The shell32/shlwapi declarations the shell folder filter and the recent documents list call.
''' </summary>
Public Class ShellNative
    ''' <summary>
    ''' STRRET: the kind of the name, then the union holding it (a pointer on 64-bit Windows at offset 8).
    ''' </summary>
    <StructLayout(LayoutKind.Explicit, Size:=272)> _
    Public Structure STRRET
        <FieldOffset(0)> Public uType As UInteger
        <FieldOffset(8)> Public pOleStr As IntPtr
    End Structure

    <DllImport("shlwapi.dll", CharSet:=CharSet.Unicode)> _
    Public Shared Function StrRetToBSTR(ByRef pstr As STRRET, ByVal pidl As IntPtr, <MarshalAs(UnmanagedType.BStr)> ByRef pbstr As String) As Integer
    End Function

    <DllImport("shell32.dll", CharSet:=CharSet.Unicode)> _
    Public Shared Sub SHAddToRecentDocs(ByVal uFlags As UInteger, ByVal pv As String)
    End Sub

    <DllImport("shell32.dll")> _
    Public Shared Sub SHAddToRecentDocs(ByVal uFlags As UInteger, ByVal pv As IntPtr)
    End Sub
End Class
