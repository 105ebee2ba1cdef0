Imports System.IO

''' <summary>
''' Holds the setting keys, the shared cleaner options built from them, size formatting helpers and
''' path inspection helpers that the scanners use.
''' </summary>
Public NotInheritable Class CleanerConfig
	Public Const ScanForInvalidShortcuts As String = "ScanForInvalidShortcuts"
	Public Const ScanForInvalidProgramFiles As String = "ScanForInvalidProgramFiles"
	''' <summary>
	''' This constant has the same key string as ScanForInvalidShortcuts, so both read the same
	''' setting.
	''' </summary>
	Public Const ScanForInvalidShortcutsAlt As String = "ScanForInvalidShortcuts"
	Public Const ScanForInvalidStartMenu As String = "ScanForInvalidStartMenu"
	Public Const ScanQuick As String = "ScanQuick"
	Public Const ScanForTempFiles As String = "ScanForTempFiles"
	Public Const InternetCookies As String = "InternetCookies"
	Public Const WbemLogs As String = "WbemLogs"
	Public Const WindowsTemp As String = "WindowsTemp"
	Public Const TempInternetFiles As String = "TempInternetFiles"
	Public Const LocalTemp As String = "LocalTemp"
	Public Const DumpFiles As String = "DumpFiles"
	Public Const RootTemp As String = "RootTemp"
	Public Const RecentFiles As String = "RecentFiles"
	''' <summary>
	''' Options is a structure held in a shared field. Callers change its members in place through
	''' CleanerConfig.Options, while a copy taken into a local variable would not write back.
	''' </summary>
	Public Shared Options As CleanerOptions

	''' <summary>
	''' The shared constructor runs once, before the first use of any shared member, so Options is
	''' filled from the settings before any scanner reads it.
	''' </summary>
	Shared Sub New()
		Call Initialize()
	End Sub

	''' <summary>
	''' Can be called again to rebuild Options from the current settings. It replaces the whole
	''' structure, so every member not set here (SandBox, SkipSystemFiles, ExcludedPaths and the
	''' rest) goes back to False or Nothing.
	''' </summary>
	Public Shared Sub Initialize()
		Options = New CleanerOptions()

		Options.ScanInternetCookies = BooleanSetting.Get(InternetCookies)
		Options.ScanDumpFiles = BooleanSetting.Get(DumpFiles)
		Options.ScanWindowsTemp = BooleanSetting.Get(WindowsTemp)
		Options.ScanEventLogs = BooleanSetting.Get(WbemLogs)
		Options.ScanRecentFiles = BooleanSetting.Get(RecentFiles)
		Options.ScanLocalTemp = BooleanSetting.Get(LocalTemp)

		' The lists are created before quick-scan exclusions are added, because
		' AddQuickScanExclusions appends to Exclusions.
		Options.Exclusions = New ArrayList()
		Options.BadFileMasks = New ArrayList()
		Options.SkippedPaths = New ArrayList()
		If BooleanSetting.Get(ScanQuick) Then AddQuickScanExclusions()

		Options.ProtectedPaths = New ArrayList()
		AddProtectedPaths()

		' Set last, so it only reads True after every list has been created.
		Options.IsInitialized = True
	End Sub

	Private Shared Sub AddProtectedPaths()
		Options.ProtectedPaths.Add(Environment.SystemDirectory)
		Options.ProtectedPaths.Add(Environment.GetEnvironmentVariable("programfiles"))
	End Sub

	Private Shared Sub AddQuickScanExclusions()
		' Splits a semicolon-separated list, drops empty pieces and appends the remaining pieces
		' to Exclusions.
		Dim exclusions As String() = "".Split(New String() {";"}, StringSplitOptions.RemoveEmptyEntries)
		Options.Exclusions.AddRange(exclusions)
	End Sub

	''' <summary>
	''' Divides by 1024 three times as floating point and formats with digit grouping and two
	''' decimals; for example, 1610612736 bytes gives "1.50".
	''' </summary>
	Public Shared Function FormatGigabytes(ByVal size As Long) As String
		Return Format(size / 1024 / 1024 / 1024, "##,##0.00")
	End Function

	''' <summary>
	''' Works like FormatGigabytes with one division fewer; for example, 5242880 bytes gives "5.00".
	''' </summary>
	Public Shared Function FormatMegabytes(ByVal size As Long) As String
		Return Format(size / 1024 / 1024, "##,##0.00")
	End Function

	''' <summary>
	''' Each call stores a new DirectoryInfo or FileInfo in a shared field, so the fields only hold
	''' the last path inspected. Exceptions from the file system reach the caller.
	''' </summary>
	Public Class PathInspector
		Private Shared _dir As DirectoryInfo
		Private Shared _file As FileInfo

		Public Shared Function GetDirectoryAccessTime(ByVal fullPath As String) As String
			_dir = New DirectoryInfo(fullPath)
			' CStr turns the date into text in the current culture's format.
			Return CStr(_dir.LastAccessTime)
		End Function

		Public Shared Function GetDirectoryWriteTime(ByVal fullPath As String) As String
			_dir = New DirectoryInfo(fullPath)
			Return CStr(_dir.LastWriteTime)
		End Function

		''' <summary>
		''' Adds up the lengths of the folder's own files, then recurses into every subfolder. An
		''' access error anywhere in the tree ends the whole sum with an exception.
		''' </summary>
		Private Shared Function GetFolderSize(ByVal folder As DirectoryInfo) As Long
			Dim fileEntry As FileInfo
			Dim subFolder As DirectoryInfo

			Dim totalSize As Long = 0
			For Each fileEntry In folder.GetFiles()
				totalSize += fileEntry.Length
			Next fileEntry

			For Each subFolder In folder.GetDirectories()
				totalSize += GetFolderSize(subFolder)
			Next subFolder

			Return totalSize
		End Function

		Public Shared Function GetDirectorySize(ByVal fullPath As String) As Long
			_dir = New DirectoryInfo(fullPath)
			Return GetFolderSize(_dir)
		End Function

		Public Shared Function GetFileAccessTime(ByVal fullPath As String) As String
			_file = New FileInfo(fullPath)
			Return CStr(_file.LastAccessTime)
		End Function

		Public Shared Function GetFileWriteTime(ByVal fullPath As String) As String
			_file = New FileInfo(fullPath)
			Return CStr(_file.LastWriteTime)
		End Function

		Public Shared Function GetFileSize(ByVal fullPath As String) As Long
			_file = New FileInfo(fullPath)
			Return _file.Length
		End Function

		Public Shared Function IsHiddenDirectory(ByVal fullPath As String) As Boolean
			_dir = New DirectoryInfo(fullPath)
			' Attributes.ToString lists the flag names separated by commas, such as "Hidden,
			' Directory", so a case-insensitive InStr result of 0 means the flag is absent.
			If (InStr(_dir.Attributes.ToString(), "Hidden", CompareMethod.Text) = 0) Then Return False

			Return True
		End Function

		Public Shared Function IsSystemDirectory(ByVal fullPath As String) As Boolean
			_dir = New DirectoryInfo(fullPath)
			If (InStr(_dir.Attributes.ToString(), "System", CompareMethod.Text) = 0) Then Return False

			Return True
		End Function

		Public Shared Function IsHiddenFile(ByVal fullPath As String) As Boolean
			If InStr(File.GetAttributes(fullPath).ToString(), "Hidden", CompareMethod.Text) = 0 Then Return False

			Return True
		End Function

		Public Shared Function IsProtectedFileName(ByVal fullPath As String) As Boolean
			Dim fileName As String = System.IO.Path.GetFileNameWithoutExtension(fullPath)
			' Compares the name without its extension against five decoded names; a path like
			' C:\dir\x.dat is tested as "x".
			If fileName = StringDecryptor.Decode("", 4) Or fileName = StringDecryptor.Decode("", 3) Or fileName = StringDecryptor.Decode("", 3) Or fileName = StringDecryptor.Decode("", 2) Or fileName = StringDecryptor.Decode("", 4) Then
				Return True
			End If
			Return False
		End Function

		Public Shared Function IsCleanableDirectory(ByVal fullPath As String) As Boolean
			' Returns False for lower-cased folder names that match either Like pattern. Otherwise
			' the folder counts only when its attributes include Hidden.
			If (System.IO.Path.GetFileName(fullPath).ToLower() Like StringDecryptor.Decode("", 1) OrElse System.IO.Path.GetFileName(fullPath).ToLower() Like StringDecryptor.Decode("", 3)) Then Return False

			_dir = New DirectoryInfo(fullPath)
			If InStr(_dir.Attributes.ToString(), "Hidden", CompareMethod.Text) = 0 Then Return False

			Return True
		End Function

		Public Shared Function IsSystemFile(ByVal fullPath As String) As Boolean
			' File.GetAttributes throws for a missing path rather than returning False.
			If InStr(File.GetAttributes(fullPath).ToString(), "System", CompareMethod.Text) = 0 Then Return False

			Return True
		End Function
	End Class

	''' <summary>
	''' Members that Initialize does not set keep their defaults until other code assigns them.
	''' </summary>
	Public Structure CleanerOptions
		Public AutoSelect As Boolean
		Public ConfirmBeforeDelete As Boolean
		Public ShowDetails As Boolean
		Public CustomPath As String
		Public Exclusions As ArrayList
		Public ReportFolder As String
		Public ScanInternetCookies As Boolean
		Public ScanEventLogs As Boolean
		Public ScanTempFiles As Boolean
		Public ScanWindowsTemp As Boolean
		Public ScanLocalTemp As Boolean
		Public ScanDumpFiles As Boolean
		Public ScanRootTemp As Boolean
		Public ScanRecentFiles As Boolean
		Public ExcludedPaths As ArrayList
		Public ProtectedPaths As ArrayList
		Public DeepScan As Boolean
		Public IsInitialized As Boolean
		Public SandBox As Boolean
		Public SkipSystemFiles As Boolean
		Public SkipHiddenFiles As Boolean
		Public ExplorerFolders As Boolean
		Public BadShortcuts As Boolean
		Public EmptyFiles As Boolean
		Public DownloadFolders As Boolean
		Public EmptyFolders As Boolean
		Public UnusedFolders As Boolean
		Public UnusedFiles As Boolean
		Public BadFileMasks As ArrayList
		Public SkippedPaths As ArrayList
	End Structure

End Class
