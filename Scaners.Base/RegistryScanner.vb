' Walks three areas of the HKEY_CLASSES_ROOT registry hive and records suspect keys through
' AddEntry. Execute calls ScanClassesRoot, which lists the subkeys of three roots and, for each
' one, starts a depth-first descent (ScanClassKeys, ScanFileExtKeys or ScanTypeKeys). The descent
' hands every nested key path to the matching Check method. That method reads the key's default
' value and, depending on how the path ends, reports it if the value is empty, looks like a class
' identifier that IsRegisteredClass cannot find, names a missing key, or is flagged by
' StartupPathChecker. The _baseKeyName field holds the top-level subkey being scanned and feeds
' the status text. Handlers that list AbortException first rethrow it so cancellation can end the
' scan, while other exceptions go to ErrorLogger.Suppress and scanning goes on.
Imports Microsoft.Win32
Imports System.IO

Public Class RegistryScanner
    Inherits RegistryEntryBase

#Region "Основные методы"

    ''' <summary>
    ''' Returns True for one special identifier, or when classId exists as a subkey under any of
    ''' three prefixes in HKEY_CLASSES_ROOT. It returns False only when all three lookups return
    ''' Nothing, or when a non-abort exception is logged before exist is set.
    ''' </summary>
    Private Shared Function IsRegisteredClass(ByVal classId As String) As Boolean
        Dim exist As Boolean = False
        Try
            ' This match short-circuits before any registry access, so that identifier is never
            ' reported as unregistered.
            If classId = StringDecryptor.Decode("WWGBEN@", 3) Then Return True

            ' AndAlso stops at the first prefix whose lookup finds a key, so later prefixes are
            ' only tried while the earlier ones are missing.
            If Registry.ClassesRoot.OpenSubKey(StringDecryptor.Decode("WWGBEN@", 5) & classId) Is Nothing AndAlso Registry.ClassesRoot.OpenSubKey(StringDecryptor.Decode("WWGBEN@", 4) & classId) Is Nothing AndAlso Registry.ClassesRoot.OpenSubKey(StringDecryptor.Decode("WWGBEN@", 6) & classId) Is Nothing Then
                Return False
            End If

            ' This is reached only when at least one lookup found a key. An exception thrown by
            ' any lookup leaves exist False, so failures count as not registered.
            exist = True
        Catch ex As AbortException
            Throw
        Catch ex As Exception
            ErrorLogger.Suppress(ex)
        End Try

        Return exist
    End Function


    ''' <summary>
    ''' Runs the three passes in a fixed order: class keys, then file extension keys, then type
    ''' keys. Each pass has its own Try, so an exception in one pass is logged and the next pass
    ''' still runs.
    ''' </summary>
    Private Sub ScanClassesRoot()
        Me.SetStatus(StringDecryptor.Decode("WWGBEN@", 3))


        ' Cancellation is checked once before the first pass opens anything, and again before and
        ' after each top-level subkey in every pass.
        CheckCancelled()
        Try

            Dim classesKey As RegistryKey = Registry.ClassesRoot.OpenSubKey(StringDecryptor.Decode("WWGBEN@", 7))
            ' Exit Sub here leaves the whole method, so when this root is absent the extension and
            ' type passes are skipped as well.
            If classesKey Is Nothing Then Exit Sub

            ' The names are read once up front. Keys added or removed during the loop do not
            ' change which top-level subkeys are visited.
            Dim keyNames As String() = classesKey.GetSubKeyNames()


            For n As Integer = 0 To keyNames.Length - 1
                ' The field is set before the status text and the call. Each pass overwrites it,
                ' so after a pass it holds the last name that pass visited.
                _baseKeyName = keyNames(n)
                Me.SetStatus(StringDecryptor.Decode("WWGBEN@", 3) & _baseKeyName)


                CheckCancelled()
                ' This per-key Try confines a failure to one top-level subkey. The loop then moves
                ' on to the next name.
                Try

                    ' The bare subkey name is passed as Name, so entries that CheckClassKey builds
                    ' from Name refer to the top-level key, however deep the failing path is.
                    ScanClassKeys(_baseKeyName, StringDecryptor.Decode("WWGBEN@", 4) & _baseKeyName)

                    CheckCancelled()
                Catch ex As AbortException
                    Throw
                Catch ex As Exception
                    ErrorLogger.Suppress(ex)
                End Try


            Next
        Catch ex As AbortException
            Throw
        Catch ex As Exception
            ErrorLogger.Suppress(ex)
        End Try


        Try

            ' Second pass. As in the first, a missing root ends the method here and skips the type
            ' pass.
            Dim AllFileExtensions As RegistryKey = Registry.ClassesRoot.OpenSubKey(StringDecryptor.Decode("WWGBEN@", 6))
            If AllFileExtensions Is Nothing Then Exit Sub

            Dim keyNames As String() = AllFileExtensions.GetSubKeyNames()

            For n As Integer = 0 To keyNames.Length - 1
                _baseKeyName = keyNames(n)
                Me.SetStatus(StringDecryptor.Decode("WWGBEN@", 1) & _baseKeyName)



                CheckCancelled()
                Try
                    ' Only a path is passed. CheckFileExtKey reports entries under the full nested
                    ' path, not under the top-level name.
                    ScanFileExtKeys(StringDecryptor.Decode("WWGBEN@", 8) & _baseKeyName)
                    CheckCancelled()
                Catch ex As AbortException
                    Throw
                Catch ex As Exception
                    ErrorLogger.Suppress(ex)
                End Try


            Next

        Catch ex As AbortException
            Throw
        Catch ex As Exception
            ErrorLogger.Suppress(ex)
        End Try

        Try

            ' Third pass, over a different root. Its results are judged by CheckTypeKey.
            Dim TypesRoot As RegistryKey = Registry.ClassesRoot.OpenSubKey(StringDecryptor.Decode("WWGBEN@", 0))
            If TypesRoot Is Nothing Then Exit Sub

            Dim keyNames As String() = TypesRoot.GetSubKeyNames()


            For n As Integer = 0 To keyNames.Length - 1
                _baseKeyName = keyNames(n)
                Me.SetStatus(StringDecryptor.Decode("WWGBEN@", 2) & _baseKeyName)

                CheckCancelled()
                Try
                    ScanTypeKeys(StringDecryptor.Decode("WWGBEN@", 4) & _baseKeyName)

                    CheckCancelled()
                Catch ex As AbortException
                    Throw
                Catch ex As Exception
                    ErrorLogger.Suppress(ex)
                End Try


            Next

        Catch ex As AbortException
            Throw
        Catch ex As Exception
            ErrorLogger.Suppress(ex)
        End Try

    End Sub


    ''' <summary>
    ''' Judges one key path by its lowercased ending. Path.ToLower is compared with the decoded
    ''' suffix unchanged, so only a lowercase suffix string can match. Several blocks test the same
    ''' suffix, so one path can be reopened and judged by each of them in turn and reported more
    ''' than once. If any block finds the key missing, Exit Sub skips all remaining blocks.
    ''' </summary>
    Private Sub CheckClassKey(ByVal Name As String, ByVal Path As String)

        Try
            Dim val As String

            If Path.ToLower.EndsWith(StringDecryptor.Decode("WWGBEN@", 8)) Then
                ' IsEmptyKey is asked about the same path before the key is opened. An empty key
                ' can therefore be reported here and again by the default-value checks below.
                If (IsEmptyKey(Registry.ClassesRoot, Path)) Then AddEntry(StringDecryptor.Decode("WWGBEN@", 4), Path, "", "", StringDecryptor.Decode("WWGBEN@", 1), StringDecryptor.Decode("WWGBEN@", 8))


                Try

                    Dim rk As RegistryKey = Registry.ClassesRoot.OpenSubKey(Path, False)
                    If rk Is Nothing Then Exit Sub

                    ' GetValue with an empty name reads the key's default value, and the second
                    ' argument yields an empty string when none is set. Convert.ToString turns
                    ' non-string data into text, so the comparisons below work on any value type.
                    val = Convert.ToString(rk.GetValue("", ""))
                    ' The key is closed before IsRegisteredClass or StartupPathChecker run. Only
                    ' the copied value is used after this.
                    rk.Close()
                    If val <> "" Then

                        ' A value wrapped in one start marker and one end marker is treated as a
                        ' class identifier. Any other non-empty value is judged as a path by
                        ' StartupPathChecker.
                        If val.StartsWith(StringDecryptor.Decode("WWGBEN@", 5)) AndAlso val.EndsWith(StringDecryptor.Decode("WWGBEN@", 6)) Then
                            ' This entry is keyed by a prefix plus Name rather than Path. Every
                            ' missing class found anywhere in one subtree is therefore filed under
                            ' the same top-level name.
                            If Not RegistryScanner.IsRegisteredClass(val) Then AddEntry(StringDecryptor.Decode("WWGBEN@", 4), StringDecryptor.Decode("WWGBEN@", 4) & Name, "", val, StringDecryptor.Decode("WWGBEN@", 7), StringDecryptor.Decode("WWGBEN@", 4))

                        ElseIf StartupPathChecker.IsUnsafeStartupPath(val) Then
                            AddEntry(StringDecryptor.Decode("WWGBEN@", 8), StringDecryptor.Decode("WWGBEN@", 1) & Name, "", val, StringDecryptor.Decode("WWGBEN@", 6), StringDecryptor.Decode("WWGBEN@", 0))

                        End If


                    End If


                Catch ex As AbortException
                    Throw
                Catch ex As Exception
                    ErrorLogger.Suppress(ex)
                End Try
            End If


            If Path.ToLower.EndsWith(StringDecryptor.Decode("WWGBEN@", 8)) Then

                Try

                    Dim rk As RegistryKey = Registry.ClassesRoot.OpenSubKey(Path, False)
                    If rk Is Nothing Then Exit Sub

                    val = Convert.ToString(rk.GetValue("", ""))
                    rk.Close()
                    ' Here an empty default value is itself reported.
                    If val = "" Then
                        AddEntry(StringDecryptor.Decode("WWGBEN@", 1), Path, "", "", StringDecryptor.Decode("WWGBEN@", 4), StringDecryptor.Decode("WWGBEN@", 4))
                    ElseIf val.StartsWith(StringDecryptor.Decode("WWGBEN@", 6)) AndAlso val.EndsWith(StringDecryptor.Decode("WWGBEN@", 8)) Then
                        If Not RegistryScanner.IsRegisteredClass(val) Then AddEntry(StringDecryptor.Decode("WWGBEN@", 6), Path, "", val, StringDecryptor.Decode("WWGBEN@", 1), StringDecryptor.Decode("WWGBEN@", 8))
                    Else
                        Try
                            ' The value is used directly as a key path, so a value naming a key
                            ' that does not exist is reported with the value as data.
                            If Registry.ClassesRoot.OpenSubKey(val, False) Is Nothing Then AddEntry(StringDecryptor.Decode("WWGBEN@", 2), Path, "", val, StringDecryptor.Decode("WWGBEN@", 5), StringDecryptor.Decode("WWGBEN@", 4))
                        Catch ex As AbortException
                            Throw
                        Catch ex As Exception
                            ErrorLogger.Suppress(ex)
                        End Try
                    End If

                Catch ex As AbortException
                    Throw
                Catch ex As Exception
                    ErrorLogger.Suppress(ex)
                End Try
            End If
            If Path.ToLower.EndsWith(StringDecryptor.Decode("WWGBEN@", 3)) Then

                Try

                    Dim rk As RegistryKey = Registry.ClassesRoot.OpenSubKey(Path, False)
                    If rk Is Nothing Then Exit Sub

                    val = Convert.ToString(rk.GetValue("", ""))
                    rk.Close()

                    If val = "" Then
                        ' Same three-way split as the previous block, empty, class identifier or
                        ' key name, but with different entry texts and markers.
                        AddEntry(StringDecryptor.Decode("WWGBEN@", 0), Path, "", "", StringDecryptor.Decode("WWGBEN@", 3), StringDecryptor.Decode("WWGBEN@", 3))
                    ElseIf val.StartsWith(StringDecryptor.Decode("WWGBEN@", 7)) AndAlso val.EndsWith(StringDecryptor.Decode("WWGBEN@", 7)) Then
                        If Not RegistryScanner.IsRegisteredClass(val) Then AddEntry(StringDecryptor.Decode("WWGBEN@", 1), Path, "", val, StringDecryptor.Decode("WWGBEN@", 1), StringDecryptor.Decode("WWGBEN@", 1))
                    Else
                        Try
                            ' This lookup has its own Try, so a malformed key name in the value is
                            ' logged without skipping the blocks that follow.
                            If Registry.ClassesRoot.OpenSubKey(val, False) Is Nothing Then AddEntry(StringDecryptor.Decode("WWGBEN@", 6), Path, "", val, StringDecryptor.Decode("WWGBEN@", 7), StringDecryptor.Decode("WWGBEN@", 0))
                        Catch ex As AbortException
                            Throw
                        Catch ex As Exception
                            ErrorLogger.Suppress(ex)
                        End Try
                    End If
                Catch ex As AbortException
                    Throw
                Catch ex As Exception
                    ErrorLogger.Suppress(ex)
                End Try
            End If


            If Path.ToLower.EndsWith(StringDecryptor.Decode("WWGBEN@", 3)) Then

                Try

                    Dim rk As RegistryKey = Registry.ClassesRoot.OpenSubKey(Path, False)
                    If rk Is Nothing Then Exit Sub
                    val = Convert.ToString(rk.GetValue("", ""))
                    rk.Close()


                    If val = "" Then
                        ' The description passed here comes from Localizator.SG.Tr with id 2209.
                        ' The later blocks pass ids 2210 to 2218 the same way.
                        AddEntry(StringDecryptor.Decode("WWGBEN@", 6), Path, "", "", Localizator.SG.Tr(Localizator.SG.Tr(StringDecryptor.Decode("WWGBEN@", 0), 2209), 2209), StringDecryptor.Decode("WWGBEN@", 8))
                    Else
                        ' Only class-identifier-shaped values are checked in this block. Other
                        ' non-empty values pass here without any report.
                        If val.StartsWith(StringDecryptor.Decode("WWGBEN@", 6)) AndAlso val.EndsWith(StringDecryptor.Decode("WWGBEN@", 0)) Then
                            If Not RegistryScanner.IsRegisteredClass(val) Then AddEntry(StringDecryptor.Decode("WWGBEN@", 6), Path, "", val, StringDecryptor.Decode("WWGBEN@", 1), StringDecryptor.Decode("WWGBEN@", 0))
                        End If
                    End If


                Catch ex As AbortException
                    Throw
                Catch ex As Exception
                    ErrorLogger.Suppress(ex)
                End Try
            End If


            If Path.ToLower.EndsWith(StringDecryptor.Decode("WWGBEN@", 3)) Then

                Try

                    Dim rk As RegistryKey = Registry.ClassesRoot.OpenSubKey(Path, False)
                    If rk Is Nothing Then Exit Sub
                    val = Convert.ToString(rk.GetValue("", ""))
                    rk.Close()

                    If val = "" Then
                        AddEntry(StringDecryptor.Decode("WWGBEN@", 5), Path, "", "", Localizator.SG.Tr(StringDecryptor.Decode("WWGBEN@", 5), 2210), StringDecryptor.Decode("WWGBEN@", 6))

                    Else
                        ' Every non-empty value here is judged as a path by StartupPathChecker.
                        ' There is no class-identifier branch in this block.
                        If StartupPathChecker.IsUnsafeStartupPath(val) Then AddEntry(StringDecryptor.Decode("WWGBEN@", 4), Path, "", val, Localizator.SG.Tr(StringDecryptor.Decode("WWGBEN@", 3), 2211), StringDecryptor.Decode("WWGBEN@", 2))

                    End If
                Catch ex As AbortException
                    Throw
                Catch ex As Exception
                    ErrorLogger.Suppress(ex)
                End Try
            End If

            If Path.ToLower.EndsWith(StringDecryptor.Decode("WWGBEN@", 6)) Then


                Try

                    Dim rk As RegistryKey = Registry.ClassesRoot.OpenSubKey(Path, False)
                    If rk Is Nothing Then Exit Sub

                    val = Convert.ToString(rk.GetValue("", ""))
                    rk.Close()

                    If val = "" Then
                        AddEntry(StringDecryptor.Decode("WWGBEN@", 6), Path, "", "", Localizator.SG.Tr(StringDecryptor.Decode("WWGBEN@", 4), 2212), StringDecryptor.Decode("WWGBEN@", 8))
                    Else
                        ' Same empty-or-unsafe-path test as above, for a different suffix and with
                        ' different entry texts.
                        If StartupPathChecker.IsUnsafeStartupPath(val) Then AddEntry(StringDecryptor.Decode("WWGBEN@", 2), Path, "", val, StringDecryptor.Decode("WWGBEN@", 0), StringDecryptor.Decode("WWGBEN@", 3))
                    End If
                Catch ex As AbortException
                    Throw
                Catch ex As Exception
                    ErrorLogger.Suppress(ex)
                End Try
            End If

            If Path.ToLower.EndsWith(StringDecryptor.Decode("WWGBEN@", 3)) Then


                Try


                    Dim rk As RegistryKey = Registry.ClassesRoot.OpenSubKey(Path, False)
                    If rk Is Nothing Then Exit Sub

                    val = Convert.ToString(rk.GetValue("", ""))
                    rk.Close()

                    If val = "" Then
                        AddEntry(StringDecryptor.Decode("WWGBEN@", 1), Path, "", "", Localizator.SG.Tr(StringDecryptor.Decode("WWGBEN@", 4), 2213), StringDecryptor.Decode("WWGBEN@", 5))
                    Else
                        ' A path ending in this suffix has already been judged by three earlier
                        ' blocks, and this one adds only the empty and unsafe-path checks.
                        If StartupPathChecker.IsUnsafeStartupPath(val) Then AddEntry(StringDecryptor.Decode("WWGBEN@", 0), Path, "", val, Localizator.SG.Tr(StringDecryptor.Decode("WWGBEN@", 8), 2214), StringDecryptor.Decode("WWGBEN@", 5))
                    End If
                Catch ex As AbortException
                    Throw
                Catch ex As Exception
                    ErrorLogger.Suppress(ex)
                End Try
            End If

            If Path.ToLower.EndsWith(StringDecryptor.Decode("WWGBEN@", 7)) Then
                Try
                    Dim rk As RegistryKey = Registry.ClassesRoot.OpenSubKey(Path, False)
                    If rk Is Nothing Then Exit Sub

                    val = Convert.ToString(rk.GetValue("", ""))
                    rk.Close()

                    If val = "" Then
                        AddEntry(StringDecryptor.Decode("WWGBEN@", 1), Path, "", "", Localizator.SG.Tr(StringDecryptor.Decode("WWGBEN@", 2), 2215), StringDecryptor.Decode("WWGBEN@", 3))
                    Else

                        ' Values outside the class-identifier shape are not reported in this
                        ' block.
                        If val.StartsWith(StringDecryptor.Decode("WWGBEN@", 0)) AndAlso val.EndsWith(StringDecryptor.Decode("WWGBEN@", 8)) Then
                            If Not IsRegisteredClass(val) Then AddEntry(StringDecryptor.Decode("WWGBEN@", 7), Path, "", val, Localizator.SG.Tr(StringDecryptor.Decode("WWGBEN@", 7), 2216), StringDecryptor.Decode("WWGBEN@", 3))
                        End If

                    End If
                Catch ex As AbortException
                    Throw
                Catch ex As Exception
                    ErrorLogger.Suppress(ex)
                End Try
            End If

            If Path.ToLower.EndsWith(StringDecryptor.Decode("WWGBEN@", 8)) Then
                Try


                    Dim rk As RegistryKey = Registry.ClassesRoot.OpenSubKey(Path, False)
                    If rk Is Nothing Then Exit Sub

                    val = Convert.ToString(rk.GetValue("", ""))
                    rk.Close()

                    If val = "" Then
                        AddEntry(StringDecryptor.Decode("WWGBEN@", 4), Path, "", "", Localizator.SG.Tr(StringDecryptor.Decode("WWGBEN@", 4), 2217), StringDecryptor.Decode("WWGBEN@", 4))
                    Else

                        ' Both branches of this block report with the same id, 2218: first an
                        ' unregistered class identifier, then any other value StartupPathChecker
                        ' flags.
                        If val.StartsWith(StringDecryptor.Decode("WWGBEN@", 8)) AndAlso val.EndsWith(StringDecryptor.Decode("WWGBEN@", 4)) Then
                            If Not IsRegisteredClass(val) Then AddEntry(StringDecryptor.Decode("WWGBEN@", 6), Path, "", val, Localizator.SG.Tr(Localizator.SG.Tr(StringDecryptor.Decode("WWGBEN@", 5), 2218), 2218), StringDecryptor.Decode("WWGBEN@", 3))
                        ElseIf StartupPathChecker.IsUnsafeStartupPath(val) Then
                            AddEntry(StringDecryptor.Decode("WWGBEN@", 4), Path, "", val, Localizator.SG.Tr(Localizator.SG.Tr(StringDecryptor.Decode("WWGBEN@", 7), 2218), 2218), StringDecryptor.Decode("WWGBEN@", 3))
                        End If
                    End If
                Catch ex As AbortException
                    Throw
                Catch ex As Exception
                    ErrorLogger.Suppress(ex)
                End Try


            End If

        Catch ex As AbortException
            Throw
        Catch ex As Exception
            ErrorLogger.Suppress(ex)
        End Try

    End Sub

    ''' <summary>
    ''' Depth-first walk below Path. Each child is first judged by CheckClassKey and then descended
    ''' into, so a parent is reported before its descendants. The two calls join the child name with
    ''' different separator strings. Recursion depth follows the nesting depth of the keys, and Name
    ''' is passed down unchanged.
    ''' </summary>
    Private Sub ScanClassKeys(ByVal Name As String, ByVal Path As String)

        Try
            ' OpenSubKey with one argument opens the key read-only. The recursive calls each open
            ' and close their own child keys.
            Dim classKey As RegistryKey = Registry.ClassesRoot.OpenSubKey(Path)
            If classKey Is Nothing Then Exit Sub


            For Each subKeyName As String In classKey.GetSubKeyNames
                ' A per-child Try, so a failure in one child subtree is logged and its siblings
                ' are still visited.
                Try
                    CheckClassKey(Name, Path & StringDecryptor.Decode("WWGBEN@", 3) & subKeyName)
                    ScanClassKeys(Name, Path & StringDecryptor.Decode("WWGBEN@", 2) & subKeyName)
                    ' Cancellation is checked after each child's whole subtree has been checked
                    ' and walked.
                    Me.CheckCancelled()
                Catch ex As AbortException
                    Throw
                Catch ex As Exception
                    ErrorLogger.Suppress(ex)
                End Try
            Next
            ' This close is reached only when the loop finishes. An exception from GetSubKeyNames
            ' goes straight to the handlers below.
            classKey.Close()
        Catch ex As AbortException
            Throw
        Catch ex As Exception
            ErrorLogger.Suppress(ex)
        End Try

    End Sub

    ''' <summary>
    ''' Judges one key path from the type pass by its lowercased ending, using two suffix blocks. In
    ''' each block an empty default value is reported, and a class-identifier-shaped value is
    ''' checked. Other values pass without a report.
    ''' </summary>
    Private Sub CheckTypeKey(ByVal Path As String)
        Try

            Dim val As String

            If Path.ToLower.EndsWith(StringDecryptor.Decode("WWGBEN@", 8)) Then
                Try
                    Dim rk As RegistryKey = Registry.ClassesRoot.OpenSubKey(Path, False)
                    If rk Is Nothing Then Exit Sub
                    val = Convert.ToString(rk.GetValue("", ""))
                    rk.Close()
                    If val = "" Then
                        AddEntry(StringDecryptor.Decode("WWGBEN@", 7), Path, "", "", Localizator.SG.Tr(StringDecryptor.Decode("WWGBEN@", 2), 2209), StringDecryptor.Decode("WWGBEN@", 3))
                    ElseIf val.StartsWith(StringDecryptor.Decode("WWGBEN@", 6)) AndAlso val.EndsWith(StringDecryptor.Decode("WWGBEN@", 7)) Then
                        Try
                            ' The value is looked up under a fixed prefix, and the entry is added
                            ' only when that key is absent.
                            If Registry.ClassesRoot.OpenSubKey(StringDecryptor.Decode("WWGBEN@", 2) & val, False) Is Nothing Then AddEntry(StringDecryptor.Decode("WWGBEN@", 3), Path, "", val, Localizator.SG.Tr(StringDecryptor.Decode("WWGBEN@", 6), 2219), StringDecryptor.Decode("WWGBEN@", 2))
                        Catch ex As Exception
                            ErrorLogger.Suppress(ex)
                        End Try
                    End If
                Catch ex As Exception
                    ErrorLogger.Suppress(ex)
                End Try
            End If

            ' This block checks a class-identifier-shaped value through IsRegisteredClass rather
            ' than by opening a key itself.
            If Path.ToLower.EndsWith(StringDecryptor.Decode("WWGBEN@", 3)) Then
                Try
                    Dim rk As RegistryKey = Registry.ClassesRoot.OpenSubKey(Path, False)
                    If rk Is Nothing Then Exit Sub
                    val = Convert.ToString(rk.GetValue("", ""))
                    rk.Close()
                    If val = "" Then
                        AddEntry(StringDecryptor.Decode("WWGBEN@", 4), Path, "", "", Localizator.SG.Tr(StringDecryptor.Decode("WWGBEN@", 3), 2220), StringDecryptor.Decode("WWGBEN@", 3))
                    ElseIf val.StartsWith(StringDecryptor.Decode("WWGBEN@", 2)) AndAlso val.EndsWith(StringDecryptor.Decode("WWGBEN@", 3)) Then
                        If Not IsRegisteredClass(val) Then
                            AddEntry(StringDecryptor.Decode("WWGBEN@", 3), Path, "", val, Localizator.SG.Tr(StringDecryptor.Decode("WWGBEN@", 4), 2221), StringDecryptor.Decode("WWGBEN@", 8))
                        End If
                    End If
                Catch ex As Exception
                    ErrorLogger.Suppress(ex)
                End Try
            End If
        Catch ex As AbortException
            Throw
        Catch ex As Exception
            ErrorLogger.Suppress(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Same depth-first pattern as ScanClassKeys, but without a per-child Try. An exception from
    ''' one child ends the loop over its remaining siblings, and the handlers below log it.
    ''' ScanClassesRoot then continues with the next top-level key.
    ''' </summary>
    Private Sub ScanTypeKeys(ByVal Path As String)
        Try
            Try

                Dim typeKey As RegistryKey = Registry.ClassesRoot.OpenSubKey(Path, False)
                If typeKey Is Nothing Then Exit Sub


                For Each subKeyName As String In typeKey.GetSubKeyNames
                    ' Check and recursion use different separator strings between Path and the
                    ' child name, as in the other walkers.
                    CheckTypeKey(Path & StringDecryptor.Decode("WWGBEN@", 2) & subKeyName)
                    ScanTypeKeys(Path & StringDecryptor.Decode("WWGBEN@", 5) & subKeyName)
                    Me.CheckCancelled()
                Next
                typeKey.Close()
            Catch ex As AbortException
                Throw
            Catch ex As Exception
                ErrorLogger.Suppress(ex)
            End Try
        Catch ex As AbortException
            Throw
        Catch ex As Exception
            ErrorLogger.Suppress(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Judges one key path from the extension pass by one of two suffixes. An empty default value
    ''' is reported, and any other value is passed to StartupPathChecker.
    ''' </summary>
    Private Sub CheckFileExtKey(ByVal Path As String)
        Try

            Dim val As String

            If Path.ToLower.EndsWith(StringDecryptor.Decode("WWGBEN@", 3)) Then
                Try
                    Dim rk As RegistryKey = Registry.ClassesRoot.OpenSubKey(Path, False)
                    If rk Is Nothing Then Exit Sub
                    val = Convert.ToString(rk.GetValue("", ""))
                    rk.Close()
                    If val = "" Then
                        AddEntry(StringDecryptor.Decode("WWGBEN@", 7), Path, "", "", Localizator.SG.Tr(StringDecryptor.Decode("WWGBEN@", 5), 2222), StringDecryptor.Decode("WWGBEN@", 3))
                    Else
                        ' A one-character file name part is dropped before the check. For example,
                        ' C:\Tools\x has the file name x, of length 1, so the path checked is
                        ' C:\Tools. A value such as C:\ has an empty file name, of length 0, and
                        ' is checked unchanged.
                        If System.IO.Path.GetFileName(val).Length = 1 Then val = System.IO.Path.GetDirectoryName(val)
                        If StartupPathChecker.IsUnsafeStartupPath(val) Then AddEntry(StringDecryptor.Decode("WWGBEN@", 8), Path, "", val, Localizator.SG.Tr(StringDecryptor.Decode("WWGBEN@", 3), 2223), StringDecryptor.Decode("WWGBEN@", 7))
                    End If
                Catch ex As Exception
                    ErrorLogger.Suppress(ex)
                End Try
            End If

            If Path.ToLower.EndsWith(StringDecryptor.Decode("WWGBEN@", 2)) Then
                Try
                    Dim rk As RegistryKey = Registry.ClassesRoot.OpenSubKey(Path, False)
                    If rk Is Nothing Then Exit Sub
                    val = Convert.ToString(rk.GetValue("", ""))
                    rk.Close()
                    If val = "" Then
                        AddEntry(StringDecryptor.Decode("WWGBEN@", 5), Path, "", "", Localizator.SG.Tr(StringDecryptor.Decode("WWGBEN@", 1), 2224), StringDecryptor.Decode("WWGBEN@", 2))
                    Else
                        ' This block applies no trimming, and the value goes to StartupPathChecker
                        ' as read.
                        If StartupPathChecker.IsUnsafeStartupPath(val) Then AddEntry(StringDecryptor.Decode("WWGBEN@", 3), Path, "", val, Localizator.SG.Tr(StringDecryptor.Decode("WWGBEN@", 8), 2225), StringDecryptor.Decode("WWGBEN@", 3))
                    End If
                Catch ex As Exception
                    ErrorLogger.Suppress(ex)
                End Try
            End If
        Catch ex As AbortException
            Throw
        Catch ex As Exception
            ErrorLogger.Suppress(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Depth-first walk of the extension pass. Each child is judged by CheckFileExtKey and then
    ''' descended into, with cancellation checked after each child subtree. As in ScanTypeKeys,
    ''' there is no per-child Try, so an exception ends the loop over the remaining siblings at that
    ''' level.
    ''' </summary>
    Private Sub ScanFileExtKeys(ByVal Path As String)

        Try

            Dim AllFileExtensions As RegistryKey = Registry.ClassesRoot.OpenSubKey(Path, False)
            If AllFileExtensions Is Nothing Then Exit Sub


            For Each AllFileExtension As String In AllFileExtensions.GetSubKeyNames
                CheckFileExtKey(Path & StringDecryptor.Decode("WWGBEN@", 4) & AllFileExtension)
                ScanFileExtKeys(Path & StringDecryptor.Decode("WWGBEN@", 7) & AllFileExtension)
                Me.CheckCancelled()
            Next
            AllFileExtensions.Close()

        Catch ex As AbortException
            Throw
        Catch ex As Exception
            ErrorLogger.Suppress(ex)
        End Try

    End Sub

#End Region

    ''' <summary>
    ''' Entry point for the base class. The whole scan runs on the calling thread, and results reach
    ''' the base only through AddEntry and SetStatus.
    ''' </summary>
    Protected Overrides Sub Execute()
        ScanClassesRoot()
    End Sub

    ''' <summary>
    ''' No setup is done here, and all the state this file uses comes from the base type and the
    ''' _baseKeyName field.
    ''' </summary>
    Public Sub New()

    End Sub

End Class
