Imports System.Globalization
Imports System.Threading
Imports Interfaces
Imports Scaners.Base

''' <summary>
''' Checks FileSystemItem: deleting, its list fields and columns, the summary for several items, the
''' tweak and list-item views of one object, and its context menu.
''' </summary>
Public Class FileSystemItemTests
    Private Shared Function D(ByVal value As String, ByVal seed As Integer) As String
        Return StringDecryptor.Decode(value, seed)
    End Function

    <Test>
    Public Sub DeleteRemovesAFileOrAFoldersFiles()
        Dim root As String = FileCleanerTests.MakeOldTree("deleting", "one.tmp", "dir/two.tmp", "dir/sub/three.tmp")
        ' A file item deletes its file; a folder item deletes the files at every depth below it
        ' but leaves the folders, so dir/sub still exists.
        Call New FileSystemItem(True, Path.Combine(root, "one.tmp"), 1, "", "").Delete()
        Call New FileSystemItem(False, Path.Combine(root, "dir"), 2, "", "").Delete()
        Assert.IsEmpty(Directory.GetFiles(root, "*", SearchOption.AllDirectories))
        Assert.IsTrue(Directory.Exists(Path.Combine(root, "dir", "sub")))
    End Sub

    <Test>
    Public Sub ItemShowsItsFieldsColumnsAndSummary()
        ' Sizes of exactly 1 MB and 2 MB make the summary's total a round 3145728 bytes.
        Dim file As New FileSystemItem(True, "/data/report.log", 1048576, "Logs", "")
        Dim folder As New FileSystemItem(False, "/data/cache", 2097152, "Cache", "")
        ' Fields are the path, the size in bytes as text, a kind text and the category; the kind
        ' differs between file and folder.
        Assert.AreEqual({"/data/report.log", "1048576", D("Äü¶ýÎ", 2), "Logs"}, file.GetFields())
        Assert.AreEqual(D("ÄÑÕØ¨·çÛ", 6), folder.GetFields()(2))
        Dim columns As ColumnHeader() = file.GetColumns()
        ' Widths in column order, with the size column right-aligned.
        Assert.AreEqual({370, 70, 100, 150}, Array.ConvertAll(columns, Function(c) c.Width))
        Assert.AreEqual(HorizontalAlignment.Right, columns(1).TextAlign)

        ' Built the way the item builds it: three translated texts around a separator, formatted
        ' with the count 2 and 1048576 + 2097152 = 3145728 bytes in megabytes; Tr without
        ' arguments returns its text unchanged.
        Dim expected As String = String.Format(Localizator.SG.Tr(D("©§ÎÝÔ·¸Ø", 8), 1307) & D("j", 4) & Localizator.SG.Tr(D("¾¶ÑÕ¨ÙÝπà¾æ", 7), 2187) & Localizator.SG.Tr(D("¾¶ÑÕ¨ÙÝπáμ", 7), 2188), 2, CleanerConfig.FormatMegabytes(3145728))
        Assert.AreEqual(expected, file.BuildSummary({file, folder}))

        Dim tweak As IBooleanTweaker = file
        Dim listed As IFileItem = file
        ' Through the tweak view, Name is the file name and Description the full path.
        Assert.AreEqual({"report.log", "/data/report.log"}, {tweak.Name, tweak.Description})
        ' Turning the tweak off unchecks the list item, so both views share one state.
        tweak.Value = False
        Assert.IsFalse(listed.Checked)
        listed.Selected = False
        Assert.IsFalse(file.IsVisible)
        Assert.IsTrue(folder.IsFolder)
    End Sub

    ''' <summary>
    ''' The Windows Forms clipboard needs a single-threaded apartment.
    ''' </summary>
    <Test, Apartment(ApartmentState.STA)>
    Public Sub MenuOffersThreeActionsAndCopyPutsThePathOnTheClipboard()
        Dim item As New FileSystemItem(True, "/data/report.log", 1, "", "")
        Dim menu As ContextMenu = DirectCast(item, IFileItem).MenuOptions
        Assert.AreEqual(3, menu.MenuItems.Count)
        menu.MenuItems(2).PerformClick()
        Assert.AreEqual("/data/report.log", Clipboard.GetText())
    End Sub
End Class

''' <summary>
''' Checks that exclusions and unselected items survive a save to a folder and a reload.
''' </summary>
Public Class SavedListTests
    Friend Shared Sub ForgetUnselectedItems()
        ' UnselectedItems keeps one shared instance in the private static field "instance";
        ' clearing it by reflection makes the next GetInstance build a new one from the folder.
        GetType(UnselectedItems).GetField("instance", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static).SetValue(Nothing, Nothing)
    End Sub

    <Test>
    Public Sub ExclusionsSavedAreLoadedAgain()
        ' ExclusionList is shared static state, so it is cleared before and after the test.
        RegistryScannerTests.ResetExclusions()
        Dim folder As String = Directory.CreateDirectory("exclusions").FullName
        ExclusionList.AddExclusion("Startup", "tool")
        ExclusionList.Save(folder)
        ExclusionList.Load(folder)
        Assert.IsTrue(ExclusionList.IsExcluded("Startup", "tool"))
        Assert.IsFalse(ExclusionList.IsExcluded("Startup", "other"))
        RegistryScannerTests.ResetExclusions()
    End Sub

    <Test>
    Public Sub UnselectedItemsSavedAreReadByAFreshInstance()
        Dim folder As String = Directory.CreateDirectory("unselected").FullName
        ForgetUnselectedItems()
        Dim items As UnselectedItems = UnselectedItems.GetInstance(folder)
        ' The later False for b.log cancels its True, so only a.log stays unselected.
        items.SetItem(GetType(FileSystemItem), "/data/a.log", True)
        items.SetItem(GetType(FileSystemItem), "/data/b.log", True)
        items.SetItem(GetType(FileSystemItem), "/data/b.log", False)
        items.Save()

        ForgetUnselectedItems()
        Dim reread As UnselectedItems = UnselectedItems.GetInstance(folder)
        Assert.AreNotSame(items, reread)
        Assert.IsTrue(reread.IsUnselected(GetType(FileSystemItem), "/data/a.log"))
        Assert.IsFalse(reread.IsUnselected(GetType(FileSystemItem), "/data/b.log"))
        ' Entries are keyed by item type as well as path: the same path under String is not
        ' unselected.
        Assert.IsFalse(reread.IsUnselected(GetType(String), "/data/a.log"))
        ' Cleared again so later tests do not get an instance tied to this folder.
        ForgetUnselectedItems()
    End Sub
End Class

''' <summary>
''' Checks the volume list and free space, CleanerConfig's stored and default options, size
''' formatting and PathInspector's file checks.
''' </summary>
Public Class DiskAndConfigTests
    <Test>
    Public Sub VolumesAndTheirFreeSpace()
        ' The code keeps drive A and drives whose id holds a D; this machine's only drive is "/".
        For Each volume As DiskVolume In DiskVolume.GetVolumes()
            ' An empty volume list also passes, as the loop then checks nothing.
            Assert.That(volume.RootPath.ToUpper() = "A" OrElse volume.RootPath.ToUpper().Contains("D"))
        Next
        ' "/" reports positive free space, while an unknown drive gives 0 rather than an
        ' exception.
        Assert.Greater(New DiskVolume("root", "", 0, "/").FreeSpace, 0)
        Assert.AreEqual(0, New DiskVolume("none", "", 0, "no-such-drive").FreeSpace)
    End Sub

    <Test>
    Public Sub ConfigStartsFromTheStoredSettings()
        ' A fresh store under a new GUID, so only the three values stored False here differ from
        ' the defaults Initialize uses.
        Utils.RegistrySettings.Open("Tests", "Cleaner", Guid.NewGuid())
        Utils.RegistrySettings.SetValue(CleanerConfig.LocalTemp, False)
        Utils.RegistrySettings.SetValue(CleanerConfig.WbemLogs, False)
        Utils.RegistrySettings.SetValue(CleanerConfig.WindowsTemp, False)
        CleanerConfig.Initialize()
        Assert.IsFalse(CleanerConfig.Options.ScanLocalTemp)
        Assert.AreEqual({True, False, True, False}, {CleanerConfig.Options.ScanInternetCookies, CleanerConfig.Options.ScanEventLogs, CleanerConfig.Options.ScanDumpFiles, CleanerConfig.Options.ScanWindowsTemp})
        Assert.IsTrue(CleanerConfig.Options.ScanRecentFiles)
        Assert.IsEmpty(CleanerConfig.Options.BadFileMasks)
        Assert.AreEqual(2, CleanerConfig.Options.ProtectedPaths.Count)
        Assert.IsTrue(CleanerConfig.Options.IsInitialized)
    End Sub

    <Test>
    Public Sub SizesAreFormattedInGigabytesAndMegabytes()
        ' Invariant culture fixes "." as decimal point and "," as group separator in the expected
        ' texts.
        Thread.CurrentThread.CurrentCulture = CultureInfo.InvariantCulture
        ' 1610612736 bytes is 1.5 × 2^30 and 1073741824 bytes is 1024 × 2^20, each shown to two
        ' places.
        Assert.AreEqual("1.50", CleanerConfig.FormatGigabytes(1610612736))
        Assert.AreEqual("1,024.00", CleanerConfig.FormatMegabytes(1073741824))
        Assert.AreEqual("0.00", CleanerConfig.FormatMegabytes(0))
    End Sub

    <Test>
    Public Sub PathInspectorReadsSizesAndAttributes()
        Dim root As String = FileCleanerTests.MakeOldTree("inspected", "a.txt", "sub/b.txt", ".hidden/c.txt")
        Assert.AreEqual(1, CleanerConfig.PathInspector.GetFileSize(Path.Combine(root, "a.txt")))
        ' The size sums files at every depth, including the hidden folder: three one-byte files.
        Assert.AreEqual(3, CleanerConfig.PathInspector.GetDirectorySize(root))
        ' A name starting with a dot counts as hidden, and that hidden folder is cleanable while
        ' the plain sub folder is not.
        Assert.IsTrue(CleanerConfig.PathInspector.IsHiddenDirectory(Path.Combine(root, ".hidden")))
        Assert.IsTrue(CleanerConfig.PathInspector.IsCleanableDirectory(Path.Combine(root, ".hidden")))
        Assert.IsFalse(CleanerConfig.PathInspector.IsCleanableDirectory(Path.Combine(root, "sub")))
        Assert.IsFalse(CleanerConfig.PathInspector.IsSystemFile(Path.Combine(root, "a.txt")))
        Assert.IsTrue(CleanerConfig.PathInspector.IsHiddenFile(Path.Combine(root, ".hidden")))
        Assert.IsFalse(CleanerConfig.PathInspector.IsHiddenFile(Path.Combine(root, "a.txt")))
        Dim readOnlyDir As New DirectoryInfo(Path.Combine(root, "sub"))
        ' The ReadOnly attribute alone does not make a folder a system folder.
        readOnlyDir.Attributes = readOnlyDir.Attributes Or FileAttributes.ReadOnly
        Assert.IsFalse(CleanerConfig.PathInspector.IsSystemDirectory(readOnlyDir.FullName))
    End Sub
End Class
