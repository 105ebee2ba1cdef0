Imports Microsoft.Win32
Imports System.Text.RegularExpressions

''' <summary>
''' Registry scanner built on RegistryEntryBase. Execute first runs the Stop pass, which reports
''' machine subkeys that are wholly empty or that hold empty keys. It then walks two key trees via
''' ScanKey, reporting each value whose name or string data StartupPathChecker flags as an unsafe
''' startup path. Errors are suppressed per item, so one bad key does not end a walk. AbortException
''' is rethrown at every level so cancellation gets through.
''' </summary>
Public Class RegistryScanner3
    Inherits RegistryEntryBase
    ''' <summary>
    ''' Running AND of IsEmptyKeyStrict results for one base subkey and its whole subtree. Stop
    ''' reads it after each base subkey and then sets it back to True, so it must start True.
    ''' </summary>
    Private allEmpty As Boolean = True

    ''' <summary>
    ''' Rebuilds the name one character at a time. Characters that IsKeptChar accepts are copied as
    ''' they are, and every other character goes through Rot13. Any non-abort failure is logged and
    ''' gives an empty string, which the caller then checks like any other name.
    ''' </summary>
    Private Shared Function DecodeValueName(ByVal value As String) As String
        Try
            Dim result As String = ""
            For Each ch As Char In value
                If Not IsKeptChar(ch) Then
                    ' The Char is widened to a one-character string so Rot13 can take it.
                    result &= Rot13(ch)
                Else
                    result &= ch
                End If
            Next
            Return result
        Catch ex As AbortException
            Throw
        Catch ex As Exception
            ErrorLogger.Suppress(ex)
        End Try
        Return ""
    End Function

    ''' <summary>
    ''' True when either regex test matches. An exception from either test is logged and the
    ''' character counts as not kept.
    ''' </summary>
    Public Shared Function IsKeptChar(ByVal ch As Char) As Boolean
        Try
            If IsTrackedChar(ch) OrElse IsSeparatorChar(ch) Then
                Return True
            End If
        Catch ex As AbortException
            Throw
        Catch ex As Exception
            ErrorLogger.Suppress(ex)
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Tests the character's one-character string against a stored pattern; the Decode result is
    ''' used as the regex.
    ''' </summary>
    Public Shared Function IsTrackedChar(ByVal ch As Char) As Boolean
        If Regex.IsMatch(ch.ToString, StringDecryptor.Decode("Gi'', q~e~wwg'", 0)) Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Same one-character regex test as IsTrackedChar, with a different stored pattern.
    ''' </summary>
    Public Shared Function IsSeparatorChar(ByVal ch As Char) As Boolean
        If Regex.IsMatch(ch.ToString, StringDecryptor.Decode("~~'!:~':~rt/v2'", 4)) Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Lowercases the path and returns True if it contains one stored fragment. Otherwise it
    ''' compares the whole path against a fixed list of stored names. Only an exact match of the
    ''' lowercased path is excluded there, so a longer path that starts with one of those names is
    ''' still scanned.
    ''' </summary>
    Private Shared Function IsExcludedPath(ByVal path As String) As Boolean
        path = path.ToLower
        If path.Contains(StringDecryptor.Decode("Gi~t'-~z~wvr'", 8)) Then
            Return True
        End If
        Select Case path.ToLower
            Case StringDecryptor.Decode("Gi~t'-", 7), StringDecryptor.Decode("Gi", 4), StringDecryptor.Decode("Gi''--~i", 7), _
                 StringDecryptor.Decode("Gi'''-", 3), StringDecryptor.Decode("Gi'''''''-", 8), StringDecryptor.Decode("Gi''-~~", 1), _
                 StringDecryptor.Decode("G~j", 0), StringDecryptor.Decode("G~~-", 4), StringDecryptor.Decode("G~'''~''/", 5), _
                 StringDecryptor.Decode("G~'/", 4), StringDecryptor.Decode("G~~''/", 7), StringDecryptor.Decode("G~~'''''''-", 7), _
                 StringDecryptor.Decode("G~~'''''-''--", 0), StringDecryptor.Decode("G~~''/", 4), StringDecryptor.Decode("G~~''/", 2), _
                 StringDecryptor.Decode("G~~-", 5), StringDecryptor.Decode("G~~-", 7), StringDecryptor.Decode("G~~'''-", 6), _
                 StringDecryptor.Decode("G~~''/", 2), StringDecryptor.Decode("G~~'-", 2), StringDecryptor.Decode("G~~''--", 6), _
                 StringDecryptor.Decode("G''~-", 4), StringDecryptor.Decode("G''/", 1), StringDecryptor.Decode("G''-~'-'--~-~~-~~~~'/''i", 3), _
                 StringDecryptor.Decode("G''-i", 3), StringDecryptor.Decode("G''''--", 5), StringDecryptor.Decode("G''''~", 6), _
                 StringDecryptor.Decode("G''--", 4), StringDecryptor.Decode("", 7), StringDecryptor.Decode("", 1), _
                 StringDecryptor.Decode("", 8), StringDecryptor.Decode("", 4), StringDecryptor.Decode("", 5), _
                 StringDecryptor.Decode("", 3), StringDecryptor.Decode("", 4), StringDecryptor.Decode("", 4), _
                 StringDecryptor.Decode("", 1), StringDecryptor.Decode("", 8), StringDecryptor.Decode("", 4), _
                 StringDecryptor.Decode("", 8), StringDecryptor.Decode("", 4), StringDecryptor.Decode("", 0)
                Return True
            Case Else
        End Select
        Return False
    End Function

    ''' <summary>
    ''' ROT13 over ASCII letters. Codes 97–109 (a–m) and 65–77 (A–M) gain 13, and codes 110–122
    ''' (n–z) and 78–90 (N–Z) lose 13, so applying it twice restores a letter. For example 'b' (98)
    ''' becomes 111, 'o'. Other codes are left as Asc returned them.
    ''' </summary>
    Private Shared Function Rot13(ByVal text As String) As String
        Try
            Dim result As String = ""
            Dim ch As Char
            ch = Nothing
            For i As Integer = 0 To text.Length - 1
                ch = Convert.ToChar(text.Substring(i, 1))
                Dim code As Integer = Asc(ch)
                If code >= 97 And code <= 109 Then
                    code += 13
                ElseIf code >= 110 And code <= 122 Then
                    code -= 13
                ElseIf code >= 65 And code <= 77 Then
                    code += 13
                ElseIf code >= 78 And code <= 90 Then
                    code -= 13
                End If
                result &= ChrW(code)
            Next
            Return result
        Catch ex As AbortException
            Throw
        Catch ex As Exception
            ErrorLogger.Suppress(ex)
        End Try
        Return ""
    End Function

    ''' <summary>
    ''' Adds keyPath as one entry when the base class judges the key empty. The category, localized
    ''' message (resource 2226) and tag are fixed texts, not taken from the key.
    ''' </summary>
    Private Sub CheckEmptyKey(ByVal regKey As RegistryKey, ByVal keyPath As String)
        Try
            If MyBase.IsEmptyKey(regKey, keyPath) Then
                AddEntry(StringDecryptor.Decode("Sd|ffqgd", 4), keyPath, "", "", Localizator.SG.Tr(StringDecryptor.Decode("GhcghfxdDd|ffeW~agw'efaehWh|", 1), 2226), StringDecryptor.Decode("SR", 2))
            End If
        Catch ex As AbortException
            Throw
        Catch ex As Exception
            ErrorLogger.Suppress(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Depth-first walk. It opens keyPath under regKey read-only, then for every child runs
    ''' CheckEmptyKey on the child path and recurses into it, so each descendant is tested once. A
    ''' failing child is logged and skipped, and a missing key ends that branch.
    ''' </summary>
    Private Sub CheckEmptyKeysRecursive(ByVal regKey As RegistryKey, ByVal keyPath As String)
        Try
            If regKey Is Nothing Then Return
            Dim subKey As RegistryKey = regKey.OpenSubKey(keyPath, False)
            If subKey Is Nothing Then Return
            For Each subKeyName As String In subKey.GetSubKeyNames
                Try
                    CheckEmptyKey(regKey, keyPath & StringDecryptor.Decode("v", 8) & subKeyName)
                    CheckEmptyKeysRecursive(regKey, keyPath & StringDecryptor.Decode("'", 2) & subKeyName)
                Catch ex As AbortException
                    Throw
                Catch ex As Exception
                    ErrorLogger.Suppress(ex)
                End Try
            Next
            subKey.Close()
        Catch ex As AbortException
            Throw
        Catch ex As Exception
            ErrorLogger.Suppress(ex)
        End Try
    End Sub

    ''' <summary>
    ''' And, not AndAlso, so IsEmptyKeyStrict still runs even when allEmpty is already False. Once
    ''' False, allEmpty stays False until Stop resets it. An exception leaves it unchanged.
    ''' </summary>
    Private Sub CheckStrictEmpty(ByVal regKey As RegistryKey, ByVal keyPath As String)
        Try
            allEmpty = allEmpty And MyBase.IsEmptyKeyStrict(regKey, keyPath)
        Catch ex As AbortException
            Throw
        Catch ex As Exception
            ErrorLogger.Suppress(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Same depth-first walk as CheckEmptyKeysRecursive, but each descendant goes to
    ''' CheckStrictEmpty. allEmpty therefore ends True only if every descendant that was tested
    ''' passes the strict check.
    ''' </summary>
    Private Sub CheckStrictEmptyRecursive(ByVal regKey As RegistryKey, ByVal keyPath As String)
        Try
            If regKey Is Nothing Then Return
            Dim subKey As RegistryKey = regKey.OpenSubKey(keyPath, False)
            If subKey Is Nothing Then Return
            For Each subKeyName As String In subKey.GetSubKeyNames
                Try
                    CheckStrictEmpty(regKey, keyPath & StringDecryptor.Decode("v", 8) & subKeyName)
                    CheckStrictEmptyRecursive(regKey, keyPath & StringDecryptor.Decode("u", 7) & subKeyName)
                Catch ex As AbortException
                    Throw
                Catch ex As Exception
                    ErrorLogger.Suppress(ex)
                End Try
            Next
            subKey.Close()
        Catch ex As AbortException
            Throw
        Catch ex As Exception
            ErrorLogger.Suppress(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Opens keyPath read-only into the shared _rootKey and checks every value. The value name is
    ''' tested first, and the string data is tested only if the name was not flagged. Only String
    ''' and ExpandString data are read; other kinds, and values that fail to read, count as empty,
    ''' so only their name can match.
    ''' </summary>
    Private Sub ScanValues(ByVal regKey As RegistryKey, ByVal keyPath As String)
        Try
            MyBase.SetStatus(StringDecryptor.Decode("", 4) & keyPath)
            _rootKey = regKey.OpenSubKey(keyPath, False)
            If _rootKey IsNot Nothing Then
                For Each valueName As String In _rootKey.GetValueNames
                    Try
                        ' GetValue with default options returns ExpandString data with its
                        ' environment variables already expanded, so the check sees the expanded
                        ' path.
                        If _rootKey.GetValueKind(valueName) = RegistryValueKind.String OrElse _rootKey.GetValueKind(valueName) = RegistryValueKind.ExpandString Then
                            _subKeyName = CStr(_rootKey.GetValue(valueName))
                        Else
                            _subKeyName = ""
                        End If
                    Catch ex As AbortException
                        Throw
                    Catch ex As Exception
                        ErrorLogger.Suppress(ex)
                        _subKeyName = ""
                    End Try
                    Try
                        If StartupPathChecker.IsUnsafeStartupPath(valueName) Then
                            ' The message passes through Localizator.SG.Tr three times with
                            ' resource 2227. CheckCancelled runs after each reported entry.
                            AddEntry(regKey.Name, keyPath, valueName, _subKeyName, Localizator.SG.Tr(Localizator.SG.Tr(Localizator.SG.Tr(StringDecryptor.Decode("SnVU", 2), 2227), 2227), 2227), StringDecryptor.Decode("SQQ", 3))
                            CheckCancelled()
                        ElseIf (_subKeyName <> vbNullString) AndAlso StartupPathChecker.IsUnsafeStartupPath(_subKeyName) Then
                            AddEntry(regKey.Name, keyPath, valueName, _subKeyName, Localizator.SG.Tr(Localizator.SG.Tr(Localizator.SG.Tr(StringDecryptor.Decode("SfVU", 6), 2227), 2227), 2227), StringDecryptor.Decode("SUS", 1))
                            CheckCancelled()
                        End If
                    Catch ex As AbortException
                        Throw
                    Catch ex As Exception
                        ErrorLogger.Suppress(ex)
                    End Try
                Next
                _rootKey.Close()
            End If
        Catch ex As AbortException
            Throw
        Catch ex As Exception
            ErrorLogger.Suppress(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Recursive walk below keyPath. Each child that IsExcludedPath does not exclude gets a status
    ''' update and a cancellation check, then has its values scanned, and the walk descends into it.
    ''' A child whose full lowercased path ends with a stored suffix goes to ScanKeyValueNames
    ''' instead of ScanValues. The values of keyPath itself are not scanned here.
    ''' </summary>
    Private Sub ScanSubKeys(ByVal regKey As RegistryKey, ByVal keyPath As String)
        Try
            ' Write access is requested. If it is refused, the exception is logged below and this
            ' whole subtree is skipped.
            Dim subKey As RegistryKey = regKey.OpenSubKey(keyPath, True)
            If subKey IsNot Nothing Then
                For Each subKeyName As String In subKey.GetSubKeyNames
                    Try
                        If Not IsExcludedPath(keyPath & StringDecryptor.Decode("v", 2) & subKeyName) Then
                            MyBase.SetStatus(StringDecryptor.Decode("C~vq", 3) & keyPath & StringDecryptor.Decode("", 3) & subKeyName)
                            CheckCancelled()
                            ' An empty keyPath takes the root branch, where the child name alone
                            ' is the path and no separator is prefixed.
                            If keyPath <> vbNullString Then
                                If (keyPath & StringDecryptor.Decode("'", 3) & subKeyName).ToLower.EndsWith(StringDecryptor.Decode("~", 0)) Then
                                    ScanKeyValueNames(regKey, keyPath & StringDecryptor.Decode("'", 3) & subKeyName)
                                Else
                                    ScanValues(regKey, keyPath & StringDecryptor.Decode("v", 4) & subKeyName)
                                End If
                                ScanSubKeys(regKey, keyPath & StringDecryptor.Decode("w", 5) & subKeyName)
                            Else
                                ScanValues(regKey, subKeyName)
                                ScanSubKeys(regKey, subKeyName)
                            End If
                        End If
                    Catch ex As AbortException
                        Throw
                    Catch ex As Exception
                        ErrorLogger.Suppress(ex)
                    End Try
                Next
                subKey.Close()
            End If
        Catch ex As AbortException
            Throw
        Catch ex As Exception
            ErrorLogger.Suppress(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Runs the empty-key pass first, then ScanKey on a CurrentUser path and then a LocalMachine
    ''' path. The same instance fields (_rootKey, _baseKeyName, allEmpty) are reused by each step.
    ''' </summary>
    Protected Overrides Sub Execute()
        Me.Stop()
        ScanKey(Registry.CurrentUser, StringDecryptor.Decode("@X}~s~~-Y{quuq-\j|~l{o|}iqn~", 6))
        ScanKey(Registry.LocalMachine, StringDecryptor.Decode("@X}~s~~-[sort]g]rcw{o2]g]rcw{o-%%`!u{|q", 3))
    End Sub

    ''' <summary>
    ''' Checks the key's own values before walking its subkeys, because ScanSubKeys only scans
    ''' values of descendants.
    ''' </summary>
    Public Sub ScanKey(ByVal regKey As RegistryKey, ByVal keyPath As String)
        ScanValues(regKey, keyPath)
        ScanSubKeys(regKey, keyPath)
    End Sub

    ''' <summary>
    ''' A scan pass, which Execute calls. It Shadows the base Stop, so a call through a
    ''' RegistryEntryBase reference binds to the base member. First part: for each subkey of one
    ''' machine key, it tests that subkey and all its descendants strictly and reports the subkey
    ''' once if every test passed. Second part: for each subkey of another key, it reports every
    ''' empty descendant separately.
    ''' </summary>
    Public Shadows Sub [Stop]()
        MyBase.SetStatus(StringDecryptor.Decode("ThghreDagehhv~g", 5))
        CheckCancelled()
        Try
            _rootKey = Registry.LocalMachine.OpenSubKey(StringDecryptor.Decode("@X]`Z~iqw~x]`Z~uqu|o~u]`Z~Ym}i}]", 3), True)
            If _rootKey IsNot Nothing Then
                For Each text As String In _rootKey.GetSubKeyNames
                    _baseKeyName = text
                    MyBase.SetStatus(StringDecryptor.Decode("C~vq", 2) & _baseKeyName)
                    CheckCancelled()
                    ' The base subkey itself is tested before its descendants, so a non-empty base
                    ' subkey already makes allEmpty False.
                    CheckStrictEmpty(Registry.LocalMachine, StringDecryptor.Decode("@X]`Z~uqu|o~u]`Z~xeoYm}i}]{t|{q~r]", 6) & _baseKeyName)
                    CheckStrictEmptyRecursive(Registry.LocalMachine, StringDecryptor.Decode("@X{uq{ur1_^^Wt|_^^Xt~er{qu\]Z`s{tr]", 8) & _baseKeyName)

                    If allEmpty Then
                        MyBase.AddEntry(StringDecryptor.Decode("SR~n}'qpt'", 7), StringDecryptor.Decode("@X{+Y{quuq-\j|~l{o|}iqn~]{t|{q~r]", 3) & _baseKeyName, "", "", Localizator.SG.Tr(StringDecryptor.Decode("GhcghfxdDloel'qpt'llqwltWh|'loehx'}}'cxxe~i'}v'v'blq}Wtchlf_'iqnaWh|", 7), 2226), StringDecryptor.Decode("s{`", 2))
                    End If
                    ' Reset for the next base subkey; without it, one non-empty subkey would
                    ' suppress reports for all later ones.
                    allEmpty = True
                Next
            End If
        Catch ex As AbortException
            Throw
        Catch ex As Exception
            ErrorLogger.Suppress(ex)
            ' Any non-abort failure in the first part skips the second part entirely.
            Return
        End Try
        MyBase.SetStatus(StringDecryptor.Decode("'~i~", 2))
        CheckCancelled()
        Try
            _rootKey = Registry.LocalMachine.OpenSubKey(StringDecryptor.Decode("@X]`Z~iqw~x]`Z~uqu|o~u]`Z~Taor_", 6), True)
            If _rootKey IsNot Nothing Then
                For Each text As String In _rootKey.GetSubKeyNames
                    _baseKeyName = text
                    MyBase.SetStatus(StringDecryptor.Decode("@X]`Z~iqw~x]`Z~uqu|o~u]`Z~", 6) & _baseKeyName)
                    CheckCancelled()
                    CheckEmptyKeysRecursive(Registry.LocalMachine, StringDecryptor.Decode("@X{uq{ur1_^^Wt|_^^Xt~er{qu\]Z`s{tr]", 8) & _baseKeyName)
                Next
            End If
        Catch ex As AbortException
            Throw
        Catch ex As Exception
            ErrorLogger.Suppress(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Scans value names rather than data. Each name is decoded by DecodeValueName and the decoded
    ''' text is checked. The entry keeps both the stored name and the decoded one. CheckCancelled
    ''' sits outside the inner Try, so a cancellation it raises ends the walk through the outer
    ''' handler.
    ''' </summary>
    Public Sub ScanKeyValueNames(ByVal regKey As RegistryKey, ByVal keyPath As String)
        Try
            _rootKey = regKey.OpenSubKey(keyPath, True)
            If _rootKey IsNot Nothing Then
                For Each valueName As String In _rootKey.GetValueNames
                    _baseKeyName = valueName
                    MyBase.SetStatus(StringDecryptor.Decode("V{w~q_{}_`Z~siru{", 8) & keyPath & StringDecryptor.Decode("v", 1) & _baseKeyName)
                    CheckCancelled()
                    Try
                        _subKeyName = DecodeValueName(_baseKeyName)
                        If StartupPathChecker.IsUnsafeStartupPath(_subKeyName) Then
                            MyBase.AddEntry(regKey.Name, keyPath, _baseKeyName, _subKeyName, Localizator.SG.Tr(Localizator.SG.Tr(Localizator.SG.Tr(StringDecryptor.Decode("Tu}4", 3), 2227), 2227), 2227), StringDecryptor.Decode("SV", 2))
                        End If
                    Catch ex As Exception
                        ErrorLogger.Suppress(ex)
                    End Try
                Next
                _rootKey.Close()
            End If
        Catch ex As AbortException
            Throw
        Catch ex As Exception
            ErrorLogger.Suppress(ex)
        End Try
    End Sub
End Class
