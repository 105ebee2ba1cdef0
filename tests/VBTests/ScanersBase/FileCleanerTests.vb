Imports Scaners.Base

''' <summary>
''' Builds backdated file trees and minimal shortcut files, runs FileCleaner over them and compares
''' the names it reports through ProgressChanged. Each scan first links the root's name with a
''' trailing backslash to the folder, since that is the name the cleaner lists. What is reported
''' depends on CleanerConfig.Options, which each test resets with Initialize before adding masks,
''' flags or skipped paths. The item tests reuse these helpers.
''' </summary>
Public Class FileCleanerTests
    ' Writes a Shell Link file with just the link info that names its target.
    Friend Shared Sub WriteShortcut(ByVal shortcutPath As String, ByVal target As String)
        ' header(&H4B) holds indices 0 to 0x4B, so the header is 0x4C = 76 bytes, the size its
        ' first field states.
        Dim header(&H4B) As Byte
        BitConverter.GetBytes(&H4C).CopyTo(header, 0)
        BitConverter.GetBytes(2).CopyTo(header, &H14) ' HasLinkInfo
        Dim basePath As Byte() = Text.Encoding.Default.GetBytes(target & ChrW(0))
        Dim info(&H1B) As Byte
        ' LinkInfo size is the 0x1C header, the path with its null and one more zero for the empty
        ' suffix: "C:\gone\app.exe" takes 16 bytes with its null, giving 28 + 16 + 1 = 45.
        BitConverter.GetBytes(&H1C + basePath.Length + 1).CopyTo(info, 0)
        ' A header size of 0x1C puts the strings right after the LinkInfo header.
        BitConverter.GetBytes(&H1C).CopyTo(info, 4)
        BitConverter.GetBytes(1).CopyTo(info, 8) ' VolumeIDAndLocalBasePath
        BitConverter.GetBytes(&H1C).CopyTo(info, &H10) ' LocalBasePathOffset
        BitConverter.GetBytes(&H1C + basePath.Length).CopyTo(info, &H18) ' CommonPathSuffixOffset: ""
        Using stream As New FileStream(shortcutPath, FileMode.Create)
            stream.Write(header, 0, header.Length)
            stream.Write(info, 0, info.Length)
            stream.Write(basePath, 0, basePath.Length)
            stream.WriteByte(0)
        End Using
    End Sub

    ' Makes a folder of files, all older than the cleaner's three days.
    Friend Shared Function MakeOldTree(ByVal root As String, ByVal ParamArray files As String()) As String
        If Directory.Exists(root) Then Directory.Delete(root, True)
        For Each name As String In files
            Dim full As String = Path.Combine(root, name)
            Directory.CreateDirectory(Path.GetDirectoryName(full))
            If Not name.EndsWith("/") Then File.WriteAllText(full, "x")
        Next
        ' Times are set only after everything is created, since adding children refreshes their
        ' folders' write times; five days back clears the cleaner's age limit.
        Dim old As Date = Date.Now.AddDays(-5)
        For Each entry As String In Directory.GetFileSystemEntries(root, "*", SearchOption.AllDirectories)
            If File.Exists(entry) Then File.SetLastWriteTime(entry, old) Else Directory.SetLastWriteTime(entry, old)
        Next
        Return Path.GetFullPath(root)
    End Function

    ' The cleaner lists root & "\", which Mono's directory listing takes as it is (MONO_IOMAP does
    ' not reach it): a link of that name leads it to the folder.
    Friend Shared Sub LinkBackslashName(ByVal root As String)
        ' -sfn replaces an existing link of that name instead of making a new link inside it, so
        ' the same root can be scanned more than once.
        Dim link As New ProcessStartInfo("ln", "-sfn " & root & " '" & root & "\'")
        link.UseShellExecute = False
        Process.Start(link).WaitForExit()
    End Sub

    Private Shared Function Scan(ByVal root As String) As List(Of String)
        Dim found As New List(Of String)()
        LinkBackslashName(root)
        Dim cleaner As New FileCleaner(root)
        ' Each reported item's file name is collected; sorting makes the result independent of
        ' traversal order.
        AddHandler cleaner.ProgressChanged, Sub(s, item) found.Add(item.FileName)
        cleaner.Run(False)
        found.Sort()
        Return found
    End Function

    <Test>
    Public Sub ReportsWhatItsRulesFindAndPassesOverNewFiles()
        Dim full As String = MakeOldTree("scanroot", "old.tmp", "keep.txt", "sub/deep.tmp", "empty/")
        WriteShortcut(Path.Combine(full, "dead.lnk"), "C:\gone\app.exe")
        WriteShortcut(Path.Combine(full, "live.lnk"), Path.Combine(full, "keep.txt"))
        ' Writing the shortcuts refreshed the root's time, so the root and each added entry are
        ' set back five days again.
        For Each name As String In {"dead.lnk", "live.lnk", "empty"}
            Directory.SetLastWriteTime(full, Date.Now.AddDays(-5))
            File.SetLastWriteTime(Path.Combine(full, name), Date.Now.AddDays(-5))
        Next
        ' new.tmp keeps the current time, so the *.tmp mask must still pass it over.
        File.WriteAllText(Path.Combine(full, "new.tmp"), "x")

        CleanerConfig.Initialize()
        Assert.IsEmpty(Scan("scanroot"), "no rule chosen")

        CleanerConfig.Options.BadFileMasks.Add("*.tmp")
        CleanerConfig.Options.BadShortcuts = True
        CleanerConfig.Options.EmptyFolders = True
        ' The mask finds old.tmp and sub/deep.tmp but not new.tmp; dead.lnk is reported and
        ' live.lnk, whose target exists, is not; keep.txt matches no rule.
        Assert.AreEqual({"dead.lnk", "deep.tmp", "empty", "old.tmp"}, Scan("scanroot"))

        CleanerConfig.Options.SandBox = True
        Assert.IsEmpty(Scan("scanroot"), "sandbox")
    End Sub

    <Test>
    Public Sub FoldersUnderAProtectedPathArePassedOver()
        MakeOldTree("protectroot", "programs/a.tmp", "other/b.tmp")
        CleanerConfig.Initialize()
        CleanerConfig.Options.BadFileMasks.Add("*.tmp")
        ' The skipped "programs" folder keeps a.tmp out although it matches the mask.
        CleanerConfig.Options.SkippedPaths.Add("programs")
        Assert.AreEqual({"b.tmp"}, Scan("protectroot"))
    End Sub
End Class
