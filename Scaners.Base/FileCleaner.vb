Imports Microsoft.Win32
Imports System.IO

''' <summary>
''' Reports files and folders as FileSystemItem results through the background scanner. It first
''' looks under known program folders found through registry checks, then walks the root folder
''' according to the options in CleanerConfig.
''' </summary>
Public Class FileCleaner
    Inherits BackgroundScanner(Of FileSystemItem)

#Region " Константы "
#End Region

#Region " Приватные члены "
    '' путь корня папки  
    Dim rootPath As String
    Dim checkEnabled As Boolean
    Private currentShortcut As ShortcutFile
    Private badFolderPatterns As ArrayList

#Region " Поведения"
#End Region


#End Region

#Region " Конструктор + Инициализация "
    ''' <summary>
    ''' Appends a backslash to the root, so "C:" becomes "C:\". rootPath(0) is later used as the
    ''' drive letter when comparing paths.
    ''' </summary>
    Public Sub New(ByVal rootFolder As String)
        '' путь тэга 
        Me.rootPath = rootFolder & "\"

        ' These two decoded strings are the Like patterns that IsBadFolderName tests folder names
        ' against.
        Me.badFolderPatterns = New ArrayList
        Me.badFolderPatterns.Add(StringDecryptor.Decode("", 8))
        Me.badFolderPatterns.Add(StringDecryptor.Decode("", 1))

        ' IsCheckEnabled always returns True, so the "autorun" case in IsShownFile always shows
        ' the item.
        Me.checkEnabled = Me.IsCheckEnabled
    End Sub
#End Region

#Region " Перегруженные методы "
#End Region

#Region " Скан "

    ''' <summary>
    ''' The program folder search runs first. The walk of the root is skipped when Options.SandBox
    ''' is True.
    ''' </summary>
    Protected Overrides Sub Execute()
        '' сканируем папки программ
        If PlatformCheck.CheckRegistryKey(StringDecryptor.Decode("", 0)) Then
            SearchApps()
        End If

        If Not CleanerConfig.Options.SandBox Then
            ''если песочница, то пропускаем 
            ScanRoot(Me.rootPath)
        End If
    End Sub

    ''' <summary>
    ''' Each block runs only when its registry key check passes. It hands one folder to CheckFolder,
    ''' with a label naming what the folder belongs to.
    ''' </summary>
    Private Sub SearchApps()
        System.Console.WriteLine(StringDecryptor.Decode("", 5))
        Dim prog As String

        If PlatformCheck.CheckRegistryKey("SOFTWARE\Microsoft\Active Setup\Installed Components") Then
            System.Console.WriteLine(StringDecryptor.Decode("", 4))

            ' Builds the vendor folder from the Program Files environment variable; CheckFolder
            ' returns without work when the folder does not exist.
            prog = Environment.GetEnvironmentVariable("Programfiles")

            prog = prog & "\Xsoft"
            CheckFolder(prog, StringDecryptor.Decode("", 3))
        End If

        If PlatformCheck.CheckRegistryKey("SOFTWARE\Microsoft\Active Setup\Installed Components") Then
            System.Console.WriteLine(StringDecryptor.Decode("", 5))

            ' Registry.GetValue returns the given default when the value is missing. "НЕНАШЕЛ"
            ' does not start with the root's drive letter, so CheckFolder returns at once for it.
            prog = DirectCast(Microsoft.Win32.Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\Microsoft\Active Setup\Installed Components\{22d6f312-b0f6-11d0-94ab-0080c74c7e95}", "Installer", "НЕНАШЕЛ"), String)
            CheckFolder(prog, "HKEY_LOCAL_MACHINE\SOFTWARE\Microsoft\Active Setup\Installed Components\{22d6f312-b0f6-11d0-94ab-0080c74c7e95}")

            prog = DirectCast(Microsoft.Win32.Registry.GetValue(StringDecryptor.Decode("", 3), StringDecryptor.Decode("", 8), StringDecryptor.Decode("", 1)), String)
            CheckFolder(prog, Localizator.SG.Tr(StringDecryptor.Decode("", 3), 1115, New Object() {}))
        End If

        If PlatformCheck.CheckRegistryKey("SOFTWARE\Service") Then
            System.Console.WriteLine(StringDecryptor.Decode("", 7))

            prog = Environment.GetEnvironmentVariable("Programfiles")

            prog = prog & "\Service"
            CheckFolder(prog, Localizator.SG.Tr(StringDecryptor.Decode("", 6), 2194, New Object() {}))

            '' Папки программ на диске корня
            If prog(0) <> Me.rootPath(0) Then
                ' Runs only when Program Files is on a different drive from the root, so these
                ' folder names are also checked on the root's drive.
                CheckFolder(Me.rootPath(0) & StringDecryptor.Decode("", 7), Localizator.SG.Tr(StringDecryptor.Decode("", 5), 2194, New Object() {}))
                CheckFolder(Me.rootPath(0) & StringDecryptor.Decode("", 5), Localizator.SG.Tr(StringDecryptor.Decode("", 4), 2194, New Object() {}))
                CheckFolder(Me.rootPath(0) & StringDecryptor.Decode("", 6), Localizator.SG.Tr(StringDecryptor.Decode("", 4), 2194, New Object() {}))
            End If
        End If

        If PlatformCheck.CheckRegistryKey(StringDecryptor.Decode("", 4)) Then
            System.Console.WriteLine(StringDecryptor.Decode("", 0))
            prog = Me.rootPath(0) & StringDecryptor.Decode("", 6)
            CheckFolder(prog, Localizator.SG.Tr(StringDecryptor.Decode("", 5), 2195, New Object() {}))
        End If

        If PlatformCheck.CheckRegistryKey(StringDecryptor.Decode("", 6)) Then
            System.Console.WriteLine(StringDecryptor.Decode("", 2))
            prog = Environment.GetEnvironmentVariable(StringDecryptor.Decode("", 4))
            CheckFolder(prog, Localizator.SG.Tr(StringDecryptor.Decode("", 3), 2196, New Object() {}))
        End If

        If PlatformCheck.CheckRegistryKey("SOFTWARE\Classes\Client.Docs.Netok.Document.34.1") Then
            System.Console.WriteLine(StringDecryptor.Decode("", 0))

            prog = DirectCast(Microsoft.Win32.Registry.GetValue("HKEY_LOCAL_MACHINE\Software\Classes\Client.Docs.Netok.Document.34.1\shell\open\Command", StringDecryptor.Decode("", 1), "НЕНАШЕЛ"), String)

            CheckFolder(prog, Localizator.SG.Tr("HKEY_LOCAL_MACHINE\Software\Classes\Client.Docs.Netok.Document.34.1\shell\open\Command", 2197, New Object() {}))
        End If

        If PlatformCheck.CheckRegistryKey("SOFTWARE\Microsoft\Shared Documents") Then
            System.Console.WriteLine(StringDecryptor.Decode("", 8))
            prog = DirectCast(Microsoft.Win32.Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\Microsoft\Shared Documents", Localizator.SG.Tr(StringDecryptor.Decode("", 1), 2198, New Object() {}), "НЕНАШЕЛ"), String)

            CheckFolder(prog, Localizator.SG.Tr("HKEY_LOCAL_MACHINE\SOFTWARE\Microsoft\Shared Documents", 2198, New Object() {}))
        End If

        If PlatformCheck.CheckRegistryKey("SOFTWARE\Classes.exe\shell\open\command") Then
            System.Console.WriteLine(StringDecryptor.Decode("", 2))
            prog = DirectCast(Microsoft.Win32.Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\Classes.exe\shell\open\command", StringDecryptor.Decode("", 1), "НЕНАШЕЛ"), String)

            ' Appends a backslash only to a value longer than one character.
            If prog.Length > 1 Then
                prog = prog & "\"
            End If
            CheckFolder(prog, Localizator.SG.Tr("HKEY_LOCAL_MACHINE\SOFTWARE\Classes.exe\shell\open\command", 2199, New Object() {}))

        End If

        '' технический блок 
        If PlatformCheck.CheckRegistryKey("SOFTWARE\Classes\exe\Shell\open\command") Then
            System.Console.WriteLine(StringDecryptor.Decode("", 7))
            ' ScanProgramFiles returns at once unless the root is on the Program Files drive.
            ScanProgramFiles()
        End If

        System.Console.WriteLine(StringDecryptor.Decode("", 0))
    End Sub

    ''' <summary>
    ''' Ищет не стандартные папки в Program Files
    ''' </summary>
    Private Sub ScanProgramFiles()
        Try
            ' Compares drive letters only; for example, a root of "D:\" with Program Files on C:
            ' ends here.
            If Me.rootPath(0) <> Environment.GetEnvironmentVariable("Programfiles")(0) Then
                Return
            End If

            '' Папка некоторых программ 
            Dim prog As String = Environment.GetEnvironmentVariable("Programfiles") & "\"

            ' Uses FileInfo for the Program Files path itself, so the item is added only when that
            ' path exists as a file.
            Dim programFiles As New FileInfo(prog)
            If programFiles.Exists Then
                Me.AddItem(prog, Localizator.SG.Tr(StringDecryptor.Decode("", 7), 2200, New Object() {}), programFiles.Length)
            End If

            ' Reads the "Appdatas" environment variable. A missing folder ends the method without
            ' error.
            Dim appDataPath As String = Environment.GetEnvironmentVariable("Appdatas") & "\"
            Dim dirAppdatas As New DirectoryInfo(appDataPath)
            If Not dirAppdatas.Exists Then
                Return
            End If
            ' Takes only the files directly in this folder, not its subfolders; AddItem applies
            ' the age filter to each one.
            Dim files() As FileInfo = dirAppdatas.GetFiles()
            For Each Info As FileInfo In files

                MyBase.SetStatus(Info.FullName)
                ' CheckCancelled raises AbortException when the scan is stopped. The catch below
                ' rethrows it so that cancellation leaves the scan, while other errors are only
                ' logged.
                CheckCancelled()
                Me.AddItem(Info.FullName, Localizator.SG.Tr(StringDecryptor.Decode("", 8), 2201, New Object() {}), Info.Length)
            Next
        Catch e As AbortException
            Throw
        Catch e As Exception
            ErrorLogger.LogToEventLog(e)
        End Try
    End Sub

    ''' <summary>
    ''' Будет искать не стандартные папки по всем директориям
    ''' </summary>
    Private Sub CheckFolder(ByVal itemPath As String, ByVal BelongsTo As String)
        Try
            System.Console.WriteLine("Path '{0}'", itemPath)

            ''Просто ошибочный путь
            If itemPath(0) <> Me.rootPath(0) Then Return

            ' Ignores a path on a different drive from the root. An empty path throws on
            ' itemPath(0), and the outer catch only logs it.
            Dim folder As New DirectoryInfo(itemPath)
            If Not folder.Exists Then Return
            Dim files() As FileInfo = folder.GetFiles
            System.Console.WriteLine("Files '{0}'", files.Length)

            ' Offers every top-level file. Errors on one file are logged and the loop goes on.
            For Each Info As FileInfo In files
                System.Console.WriteLine("File '{0}'", Info.FullName)
                Try
                    MyBase.SetStatus(Info.FullName)
                    CheckCancelled()
                    Me.AddItem(Info.FullName, String.Concat(BelongsTo, Localizator.SG.Tr(StringDecryptor.Decode("", 8), 2202, New Object() {})), Info.Length)

                Catch e As AbortException
                    Throw
                Catch e As Exception
                    ErrorLogger.LogToEventLog(e)
                End Try

            Next
            '' Ищет разные папки
            Dim subfolders() As DirectoryInfo = folder.GetDirectories()
            ' Offers each subfolder as a whole, with its recursive size. A folder whose size
            ' cannot be read is logged and skipped.
            For Each dirinfo As DirectoryInfo In subfolders
                Try
                    Me.AddItem(dirinfo.FullName, BelongsTo & Localizator.SG.Tr(StringDecryptor.Decode("", 5), 2203, New Object() {}), getDirectorySize(dirinfo))
                Catch e As AbortException
                    Throw
                Catch e As Exception
                    ErrorLogger.LogToEventLog(e)
                End Try
            Next

        Catch e As AbortException
            Throw
        Catch e As Exception
            ErrorLogger.LogToEventLog(e)
        End Try
    End Sub

    ''' <summary>
    ''' Получает размер папки
    ''' </summary>
    Private Shared Function getDirectorySize(ByVal DirInfo As DirectoryInfo) As Int64
        ' Uses the same recursion as PathInspector.GetFolderSize; any access error propagates to
        ' the caller.
        Dim Size As Int64 = 0
        Dim files() As FileInfo = DirInfo.GetFiles
        For Each Info As FileInfo In files
            Size = Size + Info.Length
        Next
        '' папки 
        Dim infodirs() As DirectoryInfo = DirInfo.GetDirectories
        For Each infodir As DirectoryInfo In infodirs
            Size = Size + getDirectorySize(infodir)
        Next

        Return Size
    End Function

    ''' <summary>
    ''' Make plack if we must show file
    ''' </summary>
    Private Sub AddItem(ByVal itemPath As String, ByVal BelongsTo As String, ByVal Size As Int64)
        Try
            Dim attr As FileAttributes = File.GetAttributes(itemPath)
            ' A path is treated as a file when its attributes lack the Directory flag.
            Dim isFile As Boolean = (attr And FileAttributes.Directory) <> FileAttributes.Directory
            If isFile Then

                ' Skips files written within the last 3 days. For a file written 2 days ago,
                ' LastWriteTime plus 3 days is still in the future, so the method returns.
                Dim FileInf As New FileInfo(itemPath)

                '' Пропускаем файлы, которые свежее 3 дней 
                If (FileInf.LastWriteTime.AddDays(3) > Date.Now) Then Return

            Else
                '' Пропускаем папки, которые последний раз изменяли в последние 3 дня 
                Dim dirInfo As New DirectoryInfo(itemPath)
                ' Applies the same 3-day rule to folders, using the folder's own last write time.
                If (dirInfo.LastWriteTime.AddDays(3) > Date.Now) Then Return

            End If

            ' Reads the access time through FileInfo, for folder paths as well as files.
            Dim item As New FileSystemItem(isFile, itemPath, Size, BelongsTo, CleanerConfig.PathInspector.GetFileAccessTime(itemPath))
            ' Reports the item to the scanner, then checks for cancellation.
            MyBase.ReportProgress(item)
            CheckCancelled()

        Catch e As AbortException
            Throw
        Catch e As Exception
            ' Other errors, such as a path that has vanished, only drop this item.
            ErrorLogger.LogToEventLog(e)
        End Try
    End Sub

    ''' <summary>
    ''' If This folder not good - 
    ''' </summary>
    Private Function IsShownFile(ByVal itemPath As String) As Boolean
        ' Returns False when an exception occurs, so files that cannot be read are not shown.
        IsShownFile = False
        Try
            '' Пропускаем папки автозагрузки в профилях всех пользователей
            Dim fileName As String = Path.GetFileName(itemPath)
            If fileName IsNot Nothing Then
                ' Compares names lower-cased. "autorun" is shown while checkEnabled is True, and
                ' "startup" and "all users" are hidden before any attribute check.
                Select Case fileName.ToLower
                    Case "autorun"
                        If Me.checkEnabled Then Return True
                    Case "startup", "all users"
                        Return False
                End Select
            End If

            '' Основная проверка здесь 
            Dim isSystemFile As Boolean
            Dim isHiddenFile As Boolean

            isSystemFile = CleanerConfig.PathInspector.IsSystemFile(itemPath)
            isHiddenFile = CleanerConfig.PathInspector.IsHiddenFile(itemPath)

            ' The four branches cover every combination of the two skip flags; for example, with
            ' both set, a file that is system or hidden returns False.
            If CleanerConfig.Options.SkipSystemFiles = True And CleanerConfig.Options.SkipHiddenFiles = False Then

                If Not isSystemFile Then IsShownFile = True
                Return IsShownFile
            End If

            If CleanerConfig.Options.SkipHiddenFiles = True And CleanerConfig.Options.SkipSystemFiles = False Then

                If Not isHiddenFile Then IsShownFile = True
                Return IsShownFile
            End If


            If CleanerConfig.Options.SkipSystemFiles = True And CleanerConfig.Options.SkipHiddenFiles = True Then

                If Not isSystemFile And Not isHiddenFile Then IsShownFile = True
                Return IsShownFile
            End If


            If CleanerConfig.Options.SkipSystemFiles = False And CleanerConfig.Options.SkipHiddenFiles = False Then
                ''Обычный режим
                ''Значит показываем всё 
                Return True
            End If

        Catch e As AbortException
            Throw
        Catch e As Exception
            ErrorLogger.LogToEventLog(e)
        End Try
        Return IsShownFile
    End Function


    ''' <summary>
    ''' Отбросим нездоровье
    ''' </summary>
    Private Function IsOrdinaryFolder(ByVal itemPath As String) As Boolean
        IsOrdinaryFolder = False

        Try
            ' Returns True only when IsCleanableDirectory does not match the folder, the folder is
            ' not hidden, and its lower-cased path contains none of the four names; "c:\program
            ' files\windows mail" fails on "windows".
            If (CleanerConfig.PathInspector.IsCleanableDirectory(itemPath) = False) AndAlso (CleanerConfig.PathInspector.IsHiddenDirectory(itemPath) = False) AndAlso
                    (InStr(itemPath.ToLower, "microsoft.net") = 0) AndAlso (InStr(itemPath.ToLower, "adobe") = 0) AndAlso
                    (InStr(itemPath.ToLower, "common files") = 0) AndAlso (InStr(itemPath.ToLower, "windows") = 0) Then
                Return True
            End If

        Catch e As AbortException
            Throw
        Catch e As Exception
            ErrorLogger.LogToEventLog(e)
        End Try
        Return IsOrdinaryFolder
    End Function

    ''' <summary>
    ''' Always returns True, which gives checkEnabled its value.
    ''' </summary>
    Private Function IsCheckEnabled() As Boolean
        Return True
    End Function


    Private Function IsBadShortcut(ByVal itemPath As String) As Boolean
        IsBadShortcut = False

        Try
            Dim ext As String = Path.GetExtension(itemPath)
            If ext IsNot Nothing AndAlso ext.ToLower = ".lnk" Then
                ' Keeps the shortcut in currentShortcut, which only holds the last one read.
                Me.currentShortcut = New ShortcutFile(itemPath)
                ' targetName(0) throws on an empty name; the catch logs this and treats the
                ' shortcut as not bad.
                Dim targetName As String = Path.GetFileNameWithoutExtension(Me.currentShortcut.FromPath)

                '' Ярлык указывает на несуществующий объект
                If targetName IsNot Nothing AndAlso
                    (targetName(0) <> "{"c) AndAlso
                    (Not File.Exists(Me.currentShortcut.FromPath)) AndAlso
                    (Not File.Exists(itemPath(0) & (Me.currentShortcut.FromPath.Remove(0, 1)))) Then
                    ' A shortcut is bad when its target name does not start with "{" and the
                    ' target exists neither as stored nor on the shortcut's own drive; for
                    ' example, a shortcut on E:\ pointing to C:\app\x.exe is also tried as
                    ' E:\app\x.exe.
                    Return True

                End If
            End If


        Catch e As AbortException
            Throw
        Catch e As Exception
            ErrorLogger.LogToEventLog(e)
        End Try
        Return IsBadShortcut

    End Function

    Private Function IsBadFile(ByVal itemPath As String) As Boolean
        ' With no masks, no file counts as bad.
        If CleanerConfig.Options.BadFileMasks Is Nothing OrElse CleanerConfig.Options.BadFileMasks.Count = 0 Then
            Return False
        End If

        Try
            For Each name As String In CleanerConfig.Options.BadFileMasks
                Try
                    Dim fileName As String = Path.GetFileName(itemPath)
                    ' Lower-casing both sides makes the Like mask case-insensitive; for example,
                    ' "*.tmp" matches "CACHE.TMP".
                    If fileName IsNot Nothing AndAlso fileName.ToLower Like name.ToLower Then
                        Return True
                    End If
                Catch e As AbortException
                    Throw
                Catch e As Exception
                    ErrorLogger.LogToEventLog(e)
                End Try

            Next
            Return False
        Catch e As AbortException
            Throw
        Catch e As Exception
            ErrorLogger.LogToEventLog(e)
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Returns True on a skipped-path match. Errors in the list loop are logged, and the Explorer
    ''' check below still runs.
    ''' </summary>
    Private Function IsSkippedPath(ByVal itemPath As String) As Boolean
        IsSkippedPath = False
        '' Пропускаем программы
        Try
            ' A skipped path matches when it occurs anywhere in the lower-cased item path, so
            ' "c:\games" also matches "c:\games2\save".
            For Each FilePathName As String In CleanerConfig.Options.SkippedPaths
                '' Если путь совпадает
                Try
                    If InStr(itemPath.ToLower, FilePathName.ToLower) > 0 Then
                        Return True
                    End If
                Catch e As AbortException
                    Throw
                Catch e As Exception
                    ErrorLogger.LogToEventLog(e)
                End Try
            Next
        Catch e As AbortException
            Throw
        Catch e As Exception
            ErrorLogger.LogToEventLog(e)
        End Try


        '' Пропускаем папки проводника 
        If CleanerConfig.Options.ExplorerFolders Then
            ' With ExplorerFolders set, skips paths under the user temp folder or the Windows
            ' folder (the parent of the system directory plus "\"). Other paths return False.
            Try
                ''Пропускаем папки Temp и папки windows
                If (InStr(itemPath.ToLower, System.IO.Path.GetTempPath().ToLower) > 0) OrElse (InStr(itemPath.ToLower,
                        (System.IO.Directory.GetParent(System.Environment.SystemDirectory).ToString & "\").ToLower) > 0) Then
                    IsSkippedPath = True
                Else
                    Return False
                End If

            Catch e As AbortException
                Throw
            Catch e As Exception
                ErrorLogger.LogToEventLog(e)
            End Try
        End If

        Return IsSkippedPath
    End Function

    Private Function IsBadFolderName(ByVal itemPath As String) As Boolean
        Try
            ' Tests the last part of the path against the constructor's patterns, ignoring case.
            ' Errors also end in False.
            For Each pattern As String In Me.badFolderPatterns
                Try
                    Dim fileName As String = Path.GetFileName(itemPath)
                    If fileName IsNot Nothing AndAlso fileName.ToLower Like pattern.ToLower Then
                        Return True
                    End If
                Catch e As AbortException
                    Throw
                Catch e As Exception
                    ErrorLogger.LogToEventLog(e)
                End Try

            Next
            Return False
        Catch e As AbortException
            Throw
        Catch e As Exception
            ErrorLogger.LogToEventLog(e)
        End Try
        Return False
    End Function


    Private Sub ScanFiles(ByVal itemPath As String)
        Try
            Dim ext As String
            ' Lists only the files directly in itemPath; ScanFolder handles the subfolders.
            For Each fileName As String In Directory.GetFiles(itemPath, "*.*")
                Try
                    MyBase.SetStatus(fileName)
                    CheckCancelled()
                    If IsShownFile(fileName) = True Then
                        ' Runs the checks in this order, and the first that fits decides the
                        ' category, so a file that matches a mask is never tested as a shortcut or
                        ' an empty file.
                        If IsBadFile(fileName) Then
                            ''Расширение определяем по файлу 
                            ext = Path.GetExtension(fileName)
                            If ext IsNot Nothing Then
                                ' The category starts with the extension upper-cased and without
                                ' its dot; for example, ".log" gives "LOG".
                                AddItem(fileName, ext.ToUpper.Remove(0, 1) & Localizator.SG.Tr(StringDecryptor.Decode("", 5), 2202, New Object() {}), CleanerConfig.PathInspector.GetFileSize(fileName))
                            End If
                        ElseIf CleanerConfig.Options.BadShortcuts = True AndAlso IsBadShortcut(fileName) Then
                            AddItem(fileName, StringDecryptor.Decode("", 2), CleanerConfig.PathInspector.GetFileSize(fileName))
                        Else
                            If CleanerConfig.Options.EmptyFiles = True Then
                                ' Reports zero-length files with size 0, unless their lower-cased
                                ' path contains the decoded text.
                                If CleanerConfig.PathInspector.GetFileSize(fileName) = 0 _
                                    AndAlso (InStr(fileName.ToLower,
                                                   StringDecryptor.Decode("", 2)) = 0) Then

                                    AddItem(fileName, Localizator.SG.Tr(StringDecryptor.Decode("", 7), 2206, New Object() {}), 0)
                                End If
                            End If
                        End If
                        CheckCancelled()
                    End If

                Catch e As AbortException
                    Throw
                Catch e As Exception
                    ErrorLogger.LogToEventLog(e)
                End Try

            Next
        Catch e As AbortException
            Throw
        Catch e As Exception
            ErrorLogger.LogToEventLog(e)
        End Try

    End Sub

    Private Sub SearchFiles(ByVal itemPath As String)
        ' Handles the root's own files before its subfolders.
        ScanFiles(itemPath)
        ScanFolder(itemPath)
    End Sub

    ''' <summary>
    ''' Walks subfolders depth first and descends only into folders for which nothing was reported.
    ''' </summary>
    Private Sub ScanFolder(ByVal itemPath As String)
        Try
            For Each folder As String In Directory.GetDirectories(itemPath)
                Dim found As Boolean = False
                Try
                    ' Passes over folders matched by IsCleanableDirectory or IsSkippedPath,
                    ' together with their whole subtree.
                    If CleanerConfig.PathInspector.IsCleanableDirectory(folder) = False Then
                        If IsSkippedPath(folder) = False Then
                            Try
                                If CleanerConfig.Options.DownloadFolders = True Then
                                    If IsBadFolderName(folder) Then
                                        AddItem(folder, StringDecryptor.Decode("", 4), CleanerConfig.PathInspector.GetDirectorySize(folder))
                                        found = True
                                    End If
                                End If
                            Catch e As AbortException
                                Throw
                            Catch e As Exception
                                ErrorLogger.LogToEventLog(e)
                            End Try
                            ''Эта процедура показывает только пустые папки 
                            If Not found AndAlso (CleanerConfig.Options.EmptyFolders) AndAlso (IsOrdinaryFolder(folder)) Then
                                ' This check runs only when the folder was not already reported as
                                ' a download folder. An ordinary folder with no files and no
                                ' subfolders is reported.
                                Try
                                    If Directory.GetFileSystemEntries(folder).Length = 0 Then
                                        AddItem(folder, Localizator.SG.Tr(StringDecryptor.Decode("", 3), 2207, New Object() {}), 0)
                                        found = True
                                    End If
                                Catch e As AbortException
                                    Throw
                                Catch e As Exception
                                    ErrorLogger.LogToEventLog(e)
                                End Try
                            End If
                            ' Does not descend into a reported folder, so its contents are not
                            ' listed a second time.
                            If Not found Then
                                CheckCancelled()
                                ScanFiles(folder)
                                ScanFolder(folder)
                            End If

                        End If

                    End If
                Catch e As AbortException
                    Throw
                Catch e As Exception
                    ErrorLogger.LogToEventLog(e)
                End Try
                ' Checks for cancellation after every subfolder, including skipped ones.
                CheckCancelled()
            Next
        Catch e As AbortException
            Throw
        Catch e As Exception
            ErrorLogger.LogToEventLog(e)
        End Try

    End Sub

    Private Sub ScanRoot(ByVal itemPath As String)
        ' Returns early when there are no masks and every scan option is off.
        If CleanerConfig.Options.BadFileMasks Is Nothing OrElse CleanerConfig.Options.BadFileMasks.Count = 0 Then
            If Not CleanerConfig.Options.UnusedFolders AndAlso Not CleanerConfig.Options.BadShortcuts AndAlso
                    Not CleanerConfig.Options.EmptyFolders AndAlso Not CleanerConfig.Options.UnusedFiles AndAlso
                    Not CleanerConfig.Options.ExplorerFolders AndAlso Not CleanerConfig.Options.DownloadFolders AndAlso
                    Not CleanerConfig.Options.EmptyFiles Then
                Return
            End If
        End If

        ' Starts the walk when masks is Nothing, too. UnusedFolders, UnusedFiles and
        ' ExplorerFolders alone pass the first check but not this one, so with empty masks and
        ' only UnusedFiles set, nothing is walked.
        If CleanerConfig.Options.BadFileMasks Is Nothing OrElse CleanerConfig.Options.BadFileMasks.Count > 0 OrElse
                CleanerConfig.Options.BadShortcuts OrElse CleanerConfig.Options.EmptyFolders OrElse
                CleanerConfig.Options.DownloadFolders OrElse CleanerConfig.Options.EmptyFiles Then
            SearchFiles(itemPath)
        End If
    End Sub

#End Region
End Class
