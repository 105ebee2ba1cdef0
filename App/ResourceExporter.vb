' Provides launchers that either export the whole registry to a numbered file through regedit or
' write an embedded batch script to the desktop. RegistryBackupLauncher picks an unused path, runs
' regedit and waits for it, then checks the output before storing the backup time under
' BackupFileTag. Each ResourceExportLauncher class passes Launch to one ResourceExporter routine,
' and all three routines share ExportBat to copy a manifest resource into a .bat file.
Imports Interfaces

<WaitFormUser()>
Public Class RegistryBackupLauncher
	Implements IProgramsLauncher
	Public Const BackupFileTag$ = "LastRegBackup"

	Private ReadOnly _regFileName$

	Private ReadOnly _backPath$

	''' <summary>
	''' backPath is joined to the file name by plain concatenation, so it must already end with a
	''' path separator.
	''' </summary>
	Public Sub New(backPath$, regFileName$)
		_backPath = backPath : _regFileName = regFileName
	End Sub

	Public ReadOnly Property Title$ Implements IProgramsLauncher.Name
		Get
			Return Localizator.SG.Tr("Launch to backup registry", 1876)
		End Get
	End Property

	Public Sub Launch() Implements IProgramsLauncher.Launch
		Dim counter% = 0

		' The first candidate puts underscores between year, month and day and uses counter 0; if
		' that name exists, hyphens are used with counter 1, 2 and so on until a free name is
		' found.
		Dim path$ = _backPath & DateTime.Now.Year & "_" & DateTime.Now.Month & "_" & DateTime.Now.Day & "_" & counter & "." & _regFileName
		While IO.File.Exists(path)
			counter += 1
			path = _backPath & DateTime.Now.Year & "-" & DateTime.Now.Month & "-" & DateTime.Now.Day & "_" & counter & "." & _regFileName
		End While
		' Wait is True, so this blocks until regedit exits before the output file is checked.
		Shell("regedit /e """ & path & """", AppWinStyle.NormalFocus, True)

		'Fix for little delay in shell
		Threading.Thread.Sleep(1000)

		Dim fi As New IO.FileInfo(path)
		' Integer division gives whole mebibytes, so success needs at least 21 MiB: a 20.9 MiB
		' export gives 20 and throws.
		If fi.Exists AndAlso fi.Length \ 1024 \ 1024 > 20 Then
			System.Diagnostics.Process.Start("regedit.exe", "/l" & path)
			' Written only on success, so the stored time belongs to the last export that passed
			' the size check.
			Utils.RegistrySettings.SetValue(BackupFileTag, DateTime.Now)
		Else
			Throw New Exception(Localizator.SG.Tr("Reg-file was not created.", 2244))
		End If
	End Sub

	Public ReadOnly Property Description() As String Implements IProgramsLauncher.Description
		Get
			Return String.Format(Localizator.SG.Tr("You can make backup file with current state of your registry", 2245))
		End Get
	End Property
End Class

Public Class ResourceExportLauncherC
	Implements IProgramsLauncher
	Public ReadOnly Property Title$ Implements IProgramsLauncher.Name
		Get
			Return Localizator.SG.Tr("Enable defrag", 1590)
		End Get
	End Property

	Public Sub Launch() Implements IProgramsLauncher.Launch
		ResourceExporter.ExportEnableDefrag()
	End Sub

	Public ReadOnly Property Description() As String Implements IProgramsLauncher.Description
		Get
			Return Localizator.SG.Tr("Enable autodefrag on system startup", 2251)
		End Get
	End Property
End Class

Public Class ResourceExportLauncherA
	Implements IProgramsLauncher
	Public ReadOnly Property Title$ Implements IProgramsLauncher.Name
		Get
			Return Localizator.SG.Tr("Disable defrag", 1592)
		End Get
	End Property

	Public Sub Launch() Implements IProgramsLauncher.Launch
		ResourceExporter.ExportDisableDefrag()
	End Sub

	Public ReadOnly Property Description() As String Implements IProgramsLauncher.Description
		Get
			Return Localizator.SG.Tr("Disable autodefrag on system startup", 2252)
		End Get
	End Property
End Class

Public Class ResourceExportLauncherB
	Implements IProgramsLauncher
	Public ReadOnly Property Title$ Implements IProgramsLauncher.Name
		Get
			Return Localizator.SG.Tr("Disable defrag stat", 1589)
		End Get
	End Property

	Public Sub Launch() Implements IProgramsLauncher.Launch
		ResourceExporter.ExportDisableDefragStat()
	End Sub

	Public ReadOnly Property Description() As String Implements IProgramsLauncher.Description
		Get
			Return Localizator.SG.Tr("Disable defragmentation statistic", 2253)
		End Get
	End Property
End Class

Public Module ResourceExporter
	Public Sub ExportDisableDefrag()
		ExportBat("Disable\", Localizator.SG.Tr("Disable defrag", 1247))
	End Sub

	Public Sub ExportDisableDefragStat()
		ExportBat("DisableStat\", Localizator.SG.Tr("Disable defrag stat", 1589))
	End Sub

	Public Sub ExportEnableDefrag()
		ExportBat("Set\", Localizator.SG.Tr("Enable defrag", 1590))
	End Sub

	''' <summary>
	''' The resource name is Tweaks., then folderName, then .bat; the output is fileName plus .bat
	''' on the desktop, and FileMode.Create replaces any earlier copy.
	''' </summary>
	Private Sub ExportBat(folderName$, fileName$)
		Dim ResName$ = String.Format("Tweaks.{0}.bat", folderName)
		Dim desktop$ = FileIO.SpecialDirectories.Desktop
		Dim asm = System.Reflection.Assembly.GetAssembly(GetType(ResourceExporter))
		Using stream = asm.GetManifestResourceStream(ResName)
			Using fs As New IO.FileStream(String.Format("{0}\{1}.bat", desktop, fileName), IO.FileMode.Create)
				Dim length As Long = stream.Length
				' An upper bound of length - 1 gives exactly length bytes, and an empty resource
				' gives an empty array; Convert.ToInt32 throws OverflowException above
				' Int32.MaxValue.
				Dim data As Byte() = New Byte(System.Convert.ToInt32(length - 1)) {}
				stream.Read(data, 0, System.Convert.ToInt32(length))
				fs.Write(data, 0, System.Convert.ToInt32(length))
			End Using
		End Using
	End Sub
End Module
