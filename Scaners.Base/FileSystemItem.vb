' Wraps one file or folder found by a scan as a list row. It holds the path, size and labels given
' to the constructor and exposes them through IFileItem and IBooleanTweaker. It also builds the
' row's context menu and columns, and deletes the item from disk. Checked is the flag both
' interfaces read and write, and IsVisible backs IFileItem.Selected. GetFields and GetColumns
' return four entries each in matching order, so field i belongs under header i.
Imports System.IO
Imports System.Threading
Imports System.Globalization
Imports System.Windows.Forms
Imports Localizator

''' <summary>
''' Derives from EventArgs, so an instance can itself be passed as event data.
''' </summary>
Public Class FileSystemItem
    Inherits EventArgs
    Implements IFileItem, Interfaces.IBooleanTweaker

    ''' <summary>
    ''' New items start checked and visible. Only those two flags can change afterwards; every other
    ''' field is read-only.
    ''' </summary>
    Public Sub New(ByVal isFile As Boolean, filePath As String, ByVal size As Long, category As String, extra As String)
        _isChecked = True
        _isVisible = True
        _isFile = isFile
        _path = filePath
        _size = size
        _category = category
        _extra = extra
    End Sub

    Private _isChecked, _isVisible As Boolean
    Private ReadOnly _isFile As Boolean ' признак файла
    Private ReadOnly _path As String
    Private ReadOnly _size As Long
    Private ReadOnly _category As String
    Private ReadOnly _extra As String

#Region "IFileItem Члены"

    Public ReadOnly Property SourcePath As String
        Get
            Return _path
        End Get
    End Property

    ''' <summary>
    ''' Forwards to Checked, so ticking the item through either interface changes the same flag.
    ''' </summary>
    Public Property Value As Boolean Implements Interfaces.IBooleanTweaker.Value
        Get
            Return Checked
        End Get
        Set(value As Boolean)
            Checked = value
        End Set
    End Property

    ''' <summary>
    ''' Chooses file or folder deletion by the flag given to the constructor. File errors are
    ''' swallowed, so a locked item stays on disk without an error. For a folder, an exception from
    ''' listing the top folder's files is not caught here.
    ''' </summary>
    Public Sub Delete()
        If _isFile Then
            DeleteFile(_path)
        Else
            DeleteDirectory(New DirectoryInfo(_path))
        End If
    End Sub

    ' Удаление всех файлов из папки
    Private Shared Sub DeleteDirectory(ByVal di As DirectoryInfo)
        ' Files are removed before recursing into subfolders. Each file and each subfolder has its
        ' own catch, so one failure skips only that entry. Directories themselves are not removed
        ' by this code.
        For Each fi As FileInfo In di.GetFiles()
            Try
                DeleteFile(fi.FullName)
                ' Sleep(0) yields the rest of the time slice to other ready threads between
                ' deletions.
                Thread.Sleep(0)
            Catch
            End Try
        Next

        For Each Subdir As DirectoryInfo In di.GetDirectories()
            Try
                DeleteDirectory(Subdir)
            Catch : End Try
        Next
    End Sub

    ' Удаление файла по полному пути
    Private Shared Sub DeleteFile(ByVal filepath As String)
        Try
            File.Delete(filepath)
        Catch
        End Try
    End Sub

    Public Property Checked As Boolean Implements IFileItem.Checked
        Get
            Return _isChecked
        End Get
        Set(value As Boolean)
            _isChecked = value
        End Set
    End Property

    ''' <summary>
    ''' Returns only the last path segment, e.g. "C:\Temp\a.log" gives "a.log". It serves as
    ''' IFileItem.Description and the tweaker Name, while FullPath serves IFileItem.FileName.
    ''' </summary>
    Public ReadOnly Property FileName As String Implements IFileItem.Description, Interfaces.IBooleanTweaker.Name
        Get
            Dim fi As New FileInfo(_path)
            Return fi.Name
        End Get
    End Property

    Public ReadOnly Property FullPath As String Implements IFileItem.FileName, Interfaces.IBooleanTweaker.Description
        Get
            Return _path
        End Get
    End Property

    Public ReadOnly Property Location As String Implements IFileItem.Location
        Get
            Return FullPath
        End Get
    End Property

    ''' <summary>
    ''' A new menu with new handlers is built on every read; each handler acts on this item's path.
    ''' </summary>
    Public ReadOnly Property ItemMenu As ContextMenu Implements IFileItem.MenuOptions
        Get
            Dim openItem As MenuItem, showItem As MenuItem, copyItem As MenuItem, menu As ContextMenu
            openItem = New MenuItem(StringDecryptor.Decode("©§ÎÝÔ·¸Ø", 8), AddressOf OnOpenClick)
            showItem = New MenuItem(StringDecryptor.Decode("«¤Ê×Ý", 3), AddressOf OnShowClick)
            copyItem = New MenuItem(StringDecryptor.Decode("©§ÙÛÎÕØÒ", 8), AddressOf OnCopyClick)
            menu = New ContextMenu(New MenuItem() {openItem, showItem, copyItem})
            Return menu
        End Get
    End Property

    ''' <summary>
    ''' Casts every item to FileSystemItem, so another IFileItem implementation throws
    ''' InvalidCastException. Sizes are summed, e.g. 1048576 and 524288 give 1572864, which
    ''' FormatMegabytes turns into text. The format string joins three translated pieces and
    ''' receives the item count and that text; an empty array gives 0 and 0.
    ''' </summary>
    Public Function BuildSummary(ByVal items As IFileItem()) As String
        Dim fileItem As FileSystemItem
        Dim totalSize As Long
        For Each item As IFileItem In items
            fileItem = CType(item, FileSystemItem)
            totalSize += fileItem._size
        Next
        Return String.Format(SG.Tr(StringDecryptor.Decode("©§ÎÝÔ·¸Ø", 8), 1307) & StringDecryptor.Decode("j", 4) & SG.Tr(StringDecryptor.Decode("¾¶ÑÕ¨ÙÝπà¾æ", 7), 2187) & SG.Tr(StringDecryptor.Decode("¾¶ÑÕ¨ÙÝπáμ", 7), 2188), items.Length, CleanerConfig.FormatMegabytes(totalSize))
    End Function

    Public ReadOnly Property IsFolder As Boolean Implements IFileItem.IsFolder
        Get
            Return Not _isFile
        End Get
    End Property

    ''' <summary>
    ''' Backs IFileItem.Selected under a different name.
    ''' </summary>
    Public Property IsVisible As Boolean Implements IFileItem.Selected
        Get
            Return _isVisible
        End Get
        Set(ByVal value As Boolean)
            _isVisible = value
        End Set
    End Property

    ''' <summary>
    ''' The order is path, size, kind, category, matching the headers from GetColumns; the extra
    ''' text from the constructor is not included.
    ''' </summary>
    Public Function GetFields() As String() Implements IFileItem.GetFields
        Dim fields(3) As String
        fields(0) = _path
        ' Invariant culture keeps the number free of locale-specific formatting.
        fields(1) = _size.ToString(CultureInfo.InvariantCulture)
        ' The kind column shows one of two decoded labels, chosen by the file flag.
        fields(2) = If(_isFile, StringDecryptor.Decode("Äü¶ýÎ", 2), StringDecryptor.Decode("ÄÑÕØ¨·çÛ", 6))
        fields(3) = _category
        Return fields
    End Function

    ''' <summary>
    ''' Four headers with fixed pixel widths. The size header is right-aligned and tagged True, and
    ''' the kind header is centered.
    ''' </summary>
    Public Function GetColumns() As ColumnHeader() Implements IFileItem.GetColumns
        Dim c0, c1, c2, c3 As ColumnHeader

        c0 = New ColumnHeader
        With c0
            .Text = SG.Tr(StringDecryptor.Decode("«¤Ê×ØØÖ", 3), 1251)
            .Width = 370
        End With

        c1 = New ColumnHeader
        With c1
            .Text = SG.Tr(StringDecryptor.Decode("«Ý¥å", 7), 2191)
            .Width = 70
            .TextAlign = HorizontalAlignment.Right
            .Tag = True
        End With

        c2 = New ColumnHeader
        With c2
            .Text = SG.Tr(StringDecryptor.Decode(".±­Þ±³¿¯²¯", 2), 1301)
            .Width = 100
            .TextAlign = HorizontalAlignment.Center
        End With

        c3 = New ColumnHeader
        With c3
            .Text = SG.Tr(StringDecryptor.Decode("±ä¸¥¹¿¶¿¾øµ¢πü¬ÔÏÜÜÙÜÛ", 0), 2192)
            .Width = 150
        End With

        Return New ColumnHeader() {c0, c1, c2, c3}
    End Function

#End Region

#Region "Обработчики события MenuItem"

    Private Sub OnOpenClick(sender As Object, e As EventArgs)
        Try
            ' Starts a decoded program with the path as its argument. A failure is reported, not
            ' thrown, so the menu stays usable.
            Process.Start(StringDecryptor.Decode("ÅÙÒ´çÜ¥±Í", 0), _path)
        Catch ex As Exception
            ErrorLogger.ReportError(ex)
        End Try
    End Sub

    Private Sub OnShowClick(sender As Object, e As EventArgs)
        Try
            ' The argument is a decoded prefix directly followed by the path.
            Process.Start(StringDecryptor.Decode("§BÏÑ", 7), StringDecryptor.Decode("©j", 1) & _path)
        Catch ex As Exception
            ErrorLogger.ReportError(ex)
        End Try
    End Sub

    Private Sub OnCopyClick(sender As Object, e As EventArgs)
        ' Unlike the other two handlers, this call has no catch around it.
        Clipboard.SetText(_path)
    End Sub

#End Region

#Region "Отладка"
    Public Overrides Function ToString() As String
        ' Joins the path, a decoded separator and the raw byte size for debugging display.
        Return _path & StringDecryptor.Decode(vbTab, 5) & _size
    End Function
#End Region

End Class
