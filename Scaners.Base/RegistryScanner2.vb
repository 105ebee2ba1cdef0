' Finds child keys of a fixed parent key, under both the local-machine and current-user hives,
' whose whole subtree is empty, and records each one as an entry. Stop drives the scan. For each
' child key it calls CheckKey on the key itself and then ScanSubKeys, which recurses depth-first
' and calls CheckKey on every descendant. CheckKey folds each IsEmptyKeyStrict result into the
' shared allEmpty flag, and Stop reads and resets that flag after each child. An AbortException is
' always rethrown, while any other exception goes to ErrorLogger.Suppress so one unreadable key
' does not end the scan.
Option Strict Off : Option Explicit On
Imports Microsoft.VisualBasic

Public Class RegistryScanner2
    Inherits RegistryEntryBase
    ''' <summary>
    ''' Starts True and is only ever ANDed, so a single non-empty key anywhere in the current
    ''' subtree leaves it False until Stop resets it.
    ''' </summary>
    Private allEmpty As Boolean = True
    Private Sub CheckKey(ByVal rootKey As Microsoft.Win32.RegistryKey, ByVal keyPath As String)
        Try
            CheckCancelled()
            Me.SetStatus(StringDecryptor.Decode("ۦە۳ۚۚ۬", 4) & keyPath)
            ' If IsEmptyKeyStrict throws, the flag keeps its previous value, so a key that fails
            ' to read counts as empty.
            allEmpty = allEmpty And IsEmptyKeyStrict(rootKey, keyPath)
        Catch ex As AbortException
            Throw
        Catch ex As Exception
            ErrorLogger.Suppress(ex)
        End Try
    End Sub
    Private Sub ScanSubKeys(ByVal rootKey As Microsoft.Win32.RegistryKey, ByVal keyPath As String)
        Try
            ' One decoded path is skipped together with everything beneath it.
            If keyPath = StringDecryptor.Decode("۬ۙ۽ۨۨۗۚۗۨۘۜۡۖۖ۬۾۹ۣۘۜ۬ۤۘۙۗۡۙۖۘۥ۠ۨۘ۽ۜۜۧۘ۴۹۪ۚۖۨۖ۹ۘۜۜۤ۫ۘۘ۲ۣۙۘۙۘۥۧۘۡۗۘۢۜۦۧۘۥۦۘۘۥۣ۪ۖۗۢۘۙۜۡۗۘۢۜۨۡۘۘۗۢۜۘۥۧۘۡۥۘۘۨۦۤۦۘۦۖۨۦۘۥ۴۹ۚۖۥ۪۾ۗ۲۬۴۞ۘۥۘۛ۟۳ۚۖۢۨۘ۽ۖۙۜۨۖۥ۪۱۪ۘۥ۪۪۪ۡ۬ۘۢۗۘۘۘۛۥ۲", 1) Then Exit Sub
            Dim subKey As Microsoft.Win32.RegistryKey = rootKey.OpenSubKey(keyPath)
            If subKey Is Nothing Then Exit Sub

            ' Depth-first: for a child B with its own child C, B is checked, then the recursion
            ' checks C, before B's next sibling is handled.
            For Each subKeyName As String In subKey.GetSubKeyNames
                ' The per-child Try lets the remaining siblings be scanned after one child fails.
                Try
                    CheckCancelled()
                    Me.SetStatus(StringDecryptor.Decode("ۨۚ۳ۤۖۦۗۚۥۘۛۛۨۖۘ", 8) & keyPath & StringDecryptor.Decode("۽ۚە۪۹۽۫۱۴ۥۜۛ۽۾۴۴ۜۗۢۦۘۚۘۘۚۥۘۚۧۘۢۦۢۤۘۛۗۘۚۗۙۨۗۘۙۛۘۜۡۘۘۡۘۜۙۘۘۛۘۛۦۘۦۡۘۚۥ", 1) & subKeyName)
                    Me.CheckKey(rootKey, keyPath + StringDecryptor.Decode("۾۹۹ۥۢۡۘۘۛۘۙۨۘۙۨۘۚۨۘۡۡۖۖۜ۴ۘۖ۽۪۪ۖ۰ۙ۱ۗۙۘۖۖۜۙ۳ۘۘۡۘۙۤۜۛۧۥۨۘ", 4) + subKeyName)
                    Me.ScanSubKeys(rootKey, keyPath & StringDecryptor.Decode("۴۽ۙۨۘۜ۴ۘۘۘۜۘۘ۫ۘۘ۳ۛۥۘۜۘۖۘۡ۲ۖۖۡۖۖۘۖ۾۪۴ۗ۳ۜۨۘۙ۲ۘۘۥۛۥۘۙ۳ۘۘ۱ۚۖۜ۽۾۱ۘ", 7) & subKeyName)
                Catch ex As AbortException
                    Throw
                Catch ex As Exception
                    ErrorLogger.Suppress(ex)
                End Try
            Next subKeyName
            subKey.Close()
        Catch ex As AbortException
            Throw
        Catch ex As Exception
            ErrorLogger.Suppress(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Running the task goes straight into Stop, which holds the whole scan.
    ''' </summary>
    Protected Overrides Sub Execute()
        Me.Stop()
    End Sub
    Public Sub [Stop]()
        SetStatus(StringDecryptor.Decode("ۡۙۖۢ۴۹ۧۘۧۥۘۦ۪ۗۥۗۤۘۢۘۡۦۘۤۙۙۥۘۥۧۘ", 2))
        CheckCancelled()
        Try
            _rootKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(StringDecryptor.Decode("ۥ۾ۦۦ۴۳۽۳ۘۘ۽۶۳۳۪۱ۛۘۦۦ۪ۘۨۢۚۘۜۢۘۘۡ۱۾", 0))
            ' Exit Try rather than Exit Sub, so a missing local-machine key still lets the
            ' current-user pass run.
            If _rootKey Is Nothing Then Exit Try
            Dim names As String()
            names = _rootKey.GetSubKeyNames
            Dim i As Integer = 0
            Do While (i <= names.Length - 1)
                _baseKeyName = names(i)
                Me.SetStatus(StringDecryptor.Decode("ۧۖۥ۱ۘۘۨۘۨۦۘۦۨۘۦ۬ۘۢ۱ۘۖۘۗۘۜۦۘۗۢۘۦۘۘۜۦۘۥ۱ۘۘۤۘۜۛۘۧ۳۪۪۪ۘۙۘۘۤۙۖۖۤۨۚ۬۬ۜۧۙۚۛۛۗۡۦ", 4) & _baseKeyName)
                CheckCancelled()
                ' Base key names are lowercased and compared with decoded names; a match skips
                ' that key entirely and leaves allEmpty untouched.
                If (_baseKeyName.ToLower <> StringDecryptor.Decode("۾ۧۙۡۘۖۜۘۘ۲ۧ۴۲ۢۚۚۚۥۢۙۡۗۙۘۛۢۘۥۖۡۙۙۚۥۖۛۘ", 0) AndAlso _baseKeyName.ToLower <> StringDecryptor.Decode("۳۪ۧۢۤۦۜۘۜۜۙۿۧۚۨۢۘ۲ۖۘۮ", 3) AndAlso _baseKeyName.ToLower <> StringDecryptor.Decode("۱ۖۜۦۘۘۢۘۗۥ۱ۻۡۢۘۛۗۚۛۦۘۦ۰۪ۛۗۚۥۘۥۥۘۡۘۖۘۢۡ۲۴ۗۢۚ۴ۙ۱۲۹", 3) AndAlso _baseKeyName.ToLower <> StringDecryptor.Decode("", 0)) Then
                    ' The base key is checked before its descendants, so an entry needs the key
                    ' and every descendant to be empty; for example, a key holding data with two
                    ' empty children sets the flag False.
                    Me.CheckKey(Microsoft.Win32.Registry.LocalMachine, StringDecryptor.Decode("ۘۗۚۘۗۦۖۙ۾۽ۘۨۜۙۘۚۖۘۚۖۘۚۡۙۥۘۘۙۘۘۜۧۘۥۘۙۘۘۘۛۜۡۜۖ", 0) + _baseKeyName)
                    Me.ScanSubKeys(Microsoft.Win32.Registry.LocalMachine, StringDecryptor.Decode("۬۽۴۬ۘۘۛۘۛۦ۪ۘۤۢۜۦۣۖۗۘۘۛۙۘۙۛۘۛۧۙۖۙۘ", 2) + _baseKeyName)
                    If allEmpty Then
                        Me.AddEntry(StringDecryptor.Decode("ۡۙۖۢ۴۹", 4), StringDecryptor.Decode("۫ۘ۽ۢۥۘ", 1) + _baseKeyName, "", "", StringDecryptor.Decode("۾۽۲۽۽۹۫ۘۥۘۜۚۙۥ۪۬ۛۙۘۤۖۗۗۘ۹ۧۘۗۗۢۖۥ۪ۙۢۚۜۤۘۗۙۜۖۖ۹۪ۙۗۙ۸ۥۖۘۚۗۘۘۗۗۘۥۡۘ", 5))
                    End If
                    ' Resetting here gives each base key a fresh result; without it one non-empty
                    ' tree would block entries for every later key.
                    allEmpty = True
                End If
                i += 1
            Loop
            _rootKey.Close()
        Catch ex As AbortException
            Throw
        Catch ex As Exception
            ErrorLogger.Suppress(ex)
        End Try
        ' A second pass repeats the same logic for the current-user hive, with its own exclusions
        ' and entry text.
        Try
            _rootKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey(StringDecryptor.Decode("̰۽۬۰ۘۛۗۦۙۜۥۘۦۧۘۙۢۥۛۨ۹ۖۗۚۨ۴ۘۨۦۙۥۨۨۧۗۙۢ۱۾", 5))
            ' Nothing follows this pass, so leaving the whole method is equivalent to skipping it.
            If _rootKey Is Nothing Then Exit Sub
            Dim names As String()
            names = _rootKey.GetSubKeyNames
            Dim i As Integer = 0
            Do While (i <= names.Length - 1)
                _baseKeyName = names(i)
                Me.SetStatus(StringDecryptor.Decode("۳ۦۦۦۤۖۘۖۥۘۗۧ۫۹۪ۡ۰۴ۘۡۚۙۗ۽ۗۖ۝ۖۛۥۗۘۘۤۘۘۧۘۖۢۘۦۜۡۨۨۚۘۘ۳ۙۨۦ", 0) & _baseKeyName)
                CheckCancelled()
                If (_baseKeyName.ToLower <> StringDecryptor.Decode("ۧۙۜۧۙۢۘ", 6) AndAlso _baseKeyName.ToLower <> StringDecryptor.Decode("ۿۧۙۨۢۤۧۦ۪۴۱۹۶۪ۘۘۜۙۘۤۘۧۘ۸۲۶۴۽۰۸ۨۘ", 0) AndAlso _baseKeyName.ToLower <> StringDecryptor.Decode("۰۰ۚۙۨۛۖۘ", 6) AndAlso _baseKeyName.ToLower <> StringDecryptor.Decode("ۡ۲ۦۜۘۨۢۘۨ۹ۘۦۜۨۨۥۛۚ۸۪ۜۗۛۡۘۘۢۙ۰۰", 3)) Then
                    Me.CheckKey(Microsoft.Win32.Registry.CurrentUser, StringDecryptor.Decode("ۨۚ۳ۤۖۦۗۚ", 4) + _baseKeyName)
                    Me.ScanSubKeys(Microsoft.Win32.Registry.CurrentUser, StringDecryptor.Decode("ۛۧۜۨۨۗۘۥۖۙۜ۳۴ۙۜ۳۱۽ۥۨۚۗۡۜۦ۪ۜۚۙۨۜۛ۱۶ۘۘۘ۝", 0) & _baseKeyName)
                    If allEmpty Then
                        Me.AddEntry(StringDecryptor.Decode("ۢ۳۴۲۰۹۱۲ۘۘ۬ۘۗۚ۫۬ۙۨۘۦۚۚۤۘۢۙۗۥۨۘۘۨۘۤۛۡۚۛ۴ۡ۳۹ۦۘۖ۶۹ۘۡۚۥۗۥۗۘۤۛۘۤۘۘۥۚۛۡۥ", 0), StringDecryptor.Decode("۰۾۾۬ۘۘۚۗۗۘۨۘۘۡۖۙۤۦۨ۬ۙۨۜۘۨۤ۫۸ۤ۳ۘۘۜۥۘۘۡ۰۰۽ۖۘۘۤۘۘ۳ۜۦۢۨ۴ۗ۰۸۹", 0) & _baseKeyName, "", "", StringDecryptor.Decode("۪ۤۙۢۘۡ۬۫۱ۘ۱۹۽۪۳ۘ۹۝۝ۘۘۘۜۜۖۜۜۘۜۥۗۨۘ۸۲۹ۛۨ۳ۘۖۘۘۘۖۚۛۜۡۜ", 1))
                    End If
                    allEmpty = True
                End If
                i += 1
            Loop
            _rootKey.Close()
        Catch ex As AbortException
            Throw
        Catch ex As Exception
            ErrorLogger.Suppress(ex)
        End Try
    End Sub
End Class
