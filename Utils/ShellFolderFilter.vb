Imports System.Runtime.InteropServices

''' <summary>
''' The fixed GUID and COM visibility let the shell's file dialog call this filter as a COM object.
''' </summary>
<ComVisible(True), Guid("3766C955-DA6F-4fbc-AD36-311E342EF180")> _
Public Class ShellFolderFilter
    Implements Utils.Shell.IFolderFilter

    Public Sub New()

    End Sub
    ''' <summary>
    ''' This must be assigned before the dialog calls ShouldShow; if it is Nothing, the loop's
    ''' Length access throws.
    ''' </summary>
    Public _excludedExtensions() As String

    'examines a pidl for inclusion in the file dialog box
    Public Function ShouldShow(ByVal psf As Object, ByVal pidlFolder As IntPtr, ByVal pidlItem As IntPtr) As Integer Implements Utils.Shell.IFolderFilter.ShouldShow
        Dim folder As Utils.Shell.IShellFolder = DirectCast(psf, Utils.Shell.IShellFolder)
        Dim strRet As ShellNative.STRRET
        folder.GetDisplayNameOf(pidlItem, &H8000UI, strRet)
        Dim fileName As String
        ShellNative.StrRetToBSTR(strRet, IntPtr.Zero, fileName)
        ' if we have a folder, always show it
        Dim apidl As IntPtr() = New IntPtr(0) {}
        apidl(0) = pidlItem
        Dim attr As UInteger = &H20000000UI
        ' GetAttributesOf takes the one item in an array and overwrites attr with those of the
        ' requested bits that apply to it.
        folder.GetAttributesOf(1UI, apidl, attr)
        If (attr And &H20000000UI) = &H20000000UI Then
            Return 0
        End If
        ' Under the IFolderFilter convention, 0 shows an item and 1 hides it, so files ending in a
        ' listed extension are shown and all other files are hidden.
        For c As Integer = 0 To _excludedExtensions.Length - 1
            ' Both sides are upper-cased, so with "txt" listed, "notes.TXT" matches "." plus
            ' "TXT".
            If fileName.ToUpper().EndsWith("." + _excludedExtensions(c).ToUpper()) Then
                Return 0
            End If
        Next
        Return 1
    End Function

    'sets the flags for advanced folder filtering
    Public Function GetEnumFlags(ByVal psf As Object, ByVal pidlFolder As IntPtr, ByVal phwnd As IntPtr, <Out()> ByRef pgrfFlags As UInteger) As Integer Implements Utils.Shell.IFolderFilter.GetEnumFlags
        ' folders and non-folders
        pgrfFlags = &H60UI
        Return 0
    End Function
End Class

Public Class RecentDocuments
    Public Shared Sub AddRecentDocument(ByVal path As String)
        ShellNative.SHAddToRecentDocs(CUInt(ShardFlags.PathW), path)
    End Sub
    Public Shared Sub ClearRecentDocuments()
        ' A null item with the pidl flag clears the shell's recent documents list.
        ShellNative.SHAddToRecentDocs(CUInt(ShardFlags.Pidl), IntPtr.Zero)
    End Sub
    Public Enum ShardFlags As Integer
        Pidl = 1
        PathA = 2
        PathW = 3
    End Enum
End Class
