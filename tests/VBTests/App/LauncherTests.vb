Imports Interfaces

''' <summary>
''' Runs each launcher and checks what it leaves behind: command lines in the programs log under the
''' test home, errors in launchers.log, dates in the settings store and files in the home or its
''' desktop. Prepare runs before every test to remove the old programs log and open the settings
''' store under a fresh GUID, so values recorded by one test are not read by another. Programs may
''' be logged after Launch returns, so those tests poll with WaitFor.
''' </summary>
Public Class LauncherTests
    Private Shared ReadOnly ProgramsLog As String = Path.Combine(TestStore.Home, "windows-programs.log")

    <SetUp>
    Public Sub Prepare()
        ' File.Delete passes over a missing file, so the first test needs no log to exist.
        File.Delete(ProgramsLog)
        Utils.RegistrySettings.Open("Tests", "Launchers", Guid.NewGuid())
        Utils.ErrorLogger.ConfigureLog("Tests", Path.GetFullPath("launchers.log"))
    End Sub

    <Test>
    Public Sub SystemToolLauncherOnlyOffersToolsThatExist()
        Assert.IsNull(SystemToolLauncher.TryCreate(Path.GetFullPath("missing.exe"), "Missing", "", "", False))
        File.WriteAllText("tool.exe", "")
        Dim tool As IProgramsLauncherIcon = SystemToolLauncher.TryCreate(Path.GetFullPath("tool.exe"), "Tool", "/k tool.exe", "Checks things", True)
        Assert.AreEqual({"Tool", "Checks things"}, {tool.Name, tool.Description})

        ' Here the System and Program Files folders are "", so no listed tool exists, and the System
        ' folder has no parent to look in.
        For Each list As IProgramsLauncherIcon() In {SystemToolLauncher.GetSecurityTools(), SystemToolLauncher.GetDiskTools(), SystemToolLauncher.GetNetworkTools(), SystemToolLauncher.GetAccessoryTools()}
            Assert.IsEmpty(list)
        Next
        Assert.Throws(Of ArgumentException)(Sub() SystemToolLauncher.GetSystemTools())
    End Sub

    <Test>
    Public Sub SystemToolLauncherStartsConsoleToolsThroughCmdAndLogsAFailedStart()
        File.WriteAllText("tool.exe", "")
        ' True marks a console tool: the logged line is cmd.exe with the given arguments, not the
        ' tool's own path.
        SystemToolLauncher.TryCreate(Path.GetFullPath("tool.exe"), "Tool", "/k tool.exe", "", True).Launch()
        WaitFor(Function() File.Exists(ProgramsLog))
        Assert.AreEqual({"cmd.exe /k tool.exe"}, File.ReadAllLines(ProgramsLog))

        ' Built while the file still exists, so TryCreate returns a launcher; deleting the file
        ' afterwards makes only the start fail.
        Dim gone As IProgramsLauncher = SystemToolLauncher.TryCreate(Path.GetFullPath("tool.exe"), "Tool", "", "", False)
        File.Delete("tool.exe")
        gone.Launch()
        ' The failed start is written to the log set up in Prepare instead of escaping from
        ' Launch.
        StringAssert.Contains("Error on starting " & Path.GetFullPath("tool.exe"), File.ReadAllText("launchers.log"))
    End Sub

    Private Shared Sub WaitFor(ByVal done As Func(Of Boolean))
        ' Checks every 20 ms for at most 20 seconds; the last call decides, so a condition that
        ' turns true right at the limit still passes.
        Dim limit As Date = Date.Now.AddSeconds(20)
        While Not done() AndAlso Date.Now < limit
            Threading.Thread.Sleep(20)
        End While
        Assert.IsTrue(done(), "timed out")
    End Sub

    <Test>
    Public Sub ExternalProgramLauncherStartsItsProgram()
        ' The launcher starts its program by name through PATH, so an executable script of that
        ' name goes in a folder placed first on PATH.
        Dim folder As String = Directory.CreateDirectory("programs").FullName
        Dim program As String = Path.Combine(folder, StringLookup.a("≥", 3))
        File.WriteAllText(program, "#!/bin/sh" & vbLf & "echo started > """ & Path.Combine(folder, "ran") & """" & vbLf)
        Process.Start("chmod", "+x """ & program & """").WaitForExit()
        Dim oldPath As String = Environment.GetEnvironmentVariable("PATH")
        Environment.SetEnvironmentVariable("PATH", folder & Path.PathSeparator & oldPath)
        Try
            Call New ExternalProgramLauncher().Launch()
            WaitFor(Function() File.Exists(Path.Combine(folder, "ran")))
        Finally
            ' Restored in Finally so a timed-out wait does not leave the altered PATH for later
            ' tests.
            Environment.SetEnvironmentVariable("PATH", oldPath)
        End Try
    End Sub

    <Test>
    Public Sub RegistryBackupExportsTheStoreAndRecordsTheDate()
        Dim backups As String = Directory.CreateDirectory("backups").FullName & "\"
        Dim launcher As IProgramsLauncher = New RegistryBackupLauncher(backups, "reg")
        ' The failed export surfaces as a plain Exception and no backup date is stored, so the
        ' setting reads as its default.
        Dim ex As Exception = Assert.Throws(Of Exception)(Sub() launcher.Launch())
        Assert.AreEqual("Reg-file was not created.", ex.Message) ' the store is far below the 20 MB it asks for
        Assert.AreEqual(Date.MinValue, Utils.RegistrySettings.GetValue(RegistryBackupLauncher.BackupFileTag, Date.MinValue))

        Using big As RegistryKey = Registry.CurrentUser.CreateSubKey("Software\Tests\Big")
            ' 21 * 1024 * 1024 = 22,020,096 characters lift the exported store past 20 MB.
            big.SetValue("data", New String("x"c, 21 * 1024 * 1024))
            big.Flush()
        End Using
        Try
            launcher.Launch()
            Assert.AreEqual(Date.Today, Utils.RegistrySettings.GetValue(RegistryBackupLauncher.BackupFileTag, Date.MinValue).Date)
            Dim exported As String() = Directory.GetFiles(backups, "*.reg")
            Assert.AreEqual(2, exported.Length)
            Dim second As String = Array.Find(exported, Function(f) f.EndsWith("_1.reg")) ' the failed export's file stays
            Assert.Greater(New FileInfo(second).Length, 20 * 1024 * 1024)
            ' After a good export the launcher starts regedit with /l naming the new file.
            WaitFor(Function() File.ReadAllText(ProgramsLog).Contains("regedit.exe /l"))
            StringAssert.IsMatch("regedit.exe /l.*" & Path.GetFileName(second), File.ReadAllText(ProgramsLog))
        Finally
            ' Removed in Finally so the large key does not swell the stores other tests export.
            Registry.CurrentUser.DeleteSubKeyTree("Software\Tests\Big")
        End Try
    End Sub

    <Test>
    Public Sub ResourceExportLaunchersWriteTheirBatchFilesToTheDesktop()
        Dim desktop As String = Directory.CreateDirectory(Path.Combine(TestStore.Home, "Desktop")).FullName
        Call New ResourceExportLauncherC().Launch()
        StringAssert.Contains("/d Y", File.ReadAllText(Path.Combine(desktop, "Enable defrag.bat")))
        Call New ResourceExportLauncherA().Launch()
        StringAssert.Contains("BootOptimizeFunction"" /v Enable /t REG_SZ /d N", File.ReadAllText(Path.Combine(desktop, "Disable defrag.bat")))
        Call New ResourceExportLauncherB().Launch()
        StringAssert.Contains("EnableAutoLayout /t REG_DWORD /d 0", File.ReadAllText(Path.Combine(desktop, "Disable defrag stat.bat")))
    End Sub

    <Test>
    Public Sub RestorePointIsCreatedAndItsDateRecorded()
        Call New SystemRestorePointLauncher("Before tweaks").Launch()
        ' The restore object appends time, type, event and description separated by tabs; the
        ' launcher passes type 0, event 100 and its text prefixed "CANCELLED_BY_USER:".
        StringAssert.EndsWith(vbTab & "0" & vbTab & "100" & vbTab & "CANCELLED_BY_USER:Before tweaks", File.ReadAllLines(Path.Combine(TestStore.Home, "restore-points.txt")).Last())
        Assert.AreEqual(Date.Today, Utils.RegistrySettings.GetValue(SystemRestorePointLauncher.RestorePointKey, Date.MinValue).Date)
    End Sub
End Class
