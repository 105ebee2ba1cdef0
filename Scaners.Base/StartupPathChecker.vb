' Judges whether a startup command string names a file that cannot be found on disk.
' IsUnsafeStartupPath first normalises the command. It hands commands carrying a certain marker to
' ExtractPath for prefix-specific parsing, then runs a chain of regex and dot-count tests that end
' in PathExists or ExistsInPath. PathExists touches the disk only for drive-rooted strings, and
' ExistsInPath retries a name under each directory of a search variable. Most errors are logged or
' swallowed and lead to False.
Imports System.IO
Imports System.Text.RegularExpressions

Module StartupPathChecker

    ''' <summary>
    ''' Regex used throughout to pull a file path out of a longer string.
    ''' </summary>
    Private ReadOnly _pathPattern As String = StringDecryptor.Decode("§ç¾ÿº¬¯", 8)

    ''' <summary>
    '''     Функция обработки пути в строке
    ''' </summary>
    ''' <param name="pc">Строка для обработки пути</param>
    ''' <returns>Строка с путём до файла если он есть и строка "" если не найдено</returns>
    Private Function ExtractPath(ByVal pc As String) As String
        ' Works on a lower-cased copy. Each branch matches a known prefix while excluding one
        ' exact string, and keeps the text after the first split. If a split yields one piece,
        ' indexing (1) throws and the catch returns "". Afterwards, text past the first comma is
        ' dropped and enclosing quotes are removed. A drive letter is prepended for one prefix,
        ' and a suffix is appended when a marker is absent.
        Try
            If pc = String.Empty Then Return String.Empty

            ' разметка строки в нижний регистр
            pc = pc.ToLower

            ' Выделение пути
            If InStr(pc, StringDecryptor.Decode("ÊÙÝ×~ýÖÛÖ|ÎÛÎÝä­­jj¬­­~­ÎÙ­jÚÖÎÖÛ­Ûç­ÈÝßÎÕÖ­nj¬¯­¢jÎÜØÖ", 4), CompareMethod.Binary) = 0 AndAlso pc.StartsWith(StringDecryptor.Decode("ï¿§j", 0)) AndAlso pc <> StringDecryptor.Decode("«¤Ê×ØØÖj¤Ü«ÜµÛÞÜÕ×jÛÜ®Ü¬ßÜÛéØÕäç", 3) Then
                ' Element (1) is the text after the first match of the decoded split pattern.
                pc = Trim(Regex.Split(pc, StringDecryptor.Decode("\s+(?=:)", 4))(1))
            ElseIf pc.StartsWith(StringDecryptor.Decode("ï¿§j", 0)) AndAlso pc <> StringDecryptor.Decode("«¤Ê×ØØÖj¤Ü«ÜµÛÞÜÕ×jÛÜ®Ü¬ßÜÛéØÕ", 2) Then
                pc = Trim(Regex.Split(pc, StringDecryptor.Decode("\s+(?= \||\|)", 6))(1))
            ElseIf pc.StartsWith(StringDecryptor.Decode("*¿¿éä­¤¬¬ßÜÛéØÕ­", 7)) AndAlso pc <> StringDecryptor.Decode("«¤Ê×ØØÖj¤Ü«ÜµÛÞÜÕ", 3) Then
                ' A decoded token is removed first, so the split works on the remainder.
                pc = pc.Replace(StringDecryptor.Decode("¬·¥­jh´ßÙålßÜÛ·§", 8), "")
                pc = Trim(Regex.Split(pc, StringDecryptor.Decode("\s+(?= :)", 3))(1))
            ElseIf pc.StartsWith(Environment.SystemDirectory.ToLower & StringDecryptor.Decode("\:j", 8)) AndAlso pc <> Environment.SystemDirectory.ToLower & StringDecryptor.Decode("\"":", 4) Then 'Обработка для скобок
                pc = Trim(Regex.Split(pc, StringDecryptor.Decode("\s+(?= "")", 0))(1))
            ElseIf pc.StartsWith(Environment.SystemDirectory.Remove(0, 1).ToLower & StringDecryptor.Decode(":\j", 1)) AndAlso pc <> Environment.SystemDirectory.Remove(0, 1).ToLower & StringDecryptor.Decode(":\", 6) Then
                pc = Trim(Regex.Split(pc, StringDecryptor.Decode("\s+(?= :)", 4))(1))
            ElseIf pc.StartsWith(StringDecryptor.Decode(",¿.j", 2) & Environment.SystemDirectory.ToLower & StringDecryptor.Decode("\:", 1)) AndAlso pc <> StringDecryptor.Decode(".¿«Cj", 6) & Environment.SystemDirectory.ToLower & StringDecryptor.Decode("\:", 4) Then
                pc = pc.Replace(StringDecryptor.Decode("\:", 4), "")
                pc = Trim(Regex.Split(pc, StringDecryptor.Decode("\s+(?= ,)", 5))(1))
            ElseIf pc.StartsWith(StringDecryptor.Decode("ï½¿j", 3) & Environment.SystemDirectory.Remove(0, 1).ToLower & StringDecryptor.Decode(":\»", 7)) AndAlso pc <> StringDecryptor.Decode(".¿«Cj", 6) & Environment.SystemDirectory.Remove(0, 1).ToLower & StringDecryptor.Decode(":\", 6) Then
                pc = pc.Replace(StringDecryptor.Decode(",Ãk", 5), "")
                pc = Trim(Regex.Split(pc, StringDecryptor.Decode("\s+(?=Ã)", 2))(1))
            Else
                ' Commands with none of these prefixes yield no path.
                Return ""
            End If

            ' Выделение по запятой
            Dim s As String = Trim(pc.Split(New Char() {","c})(0))

            ' Убираем кавычки
            If s.StartsWith(StringDecryptor.Decode("*", 4)) AndAlso s.EndsWith(StringDecryptor.Decode(",""¬", 3)) Then s = s.Split(New Char() {Chr(34)})(1)

            ' Добавляем букву диска
            If s.StartsWith(StringDecryptor.Decode(".á", 6)) Then s = GetWindowsRoot()(0) & s

            ' The decoded suffix is added only when s lacks that text entirely.
            If InStr(s, StringDecryptor.Decode(".", 0)) = 0 Then s &= StringDecryptor.Decode(".", 0)

            Return s
        Catch ex As Exception
            ErrorLogger.Suppress(ex)
        End Try

        Return ""
    End Function

    ''' <summary>
    ''' Returns True only when the command seems to name a path that cannot be found. The outer
    ''' catch and every undecided branch yield False.
    ''' </summary>
    Public Function IsUnsafeStartupPath(ByVal pc As String) As Boolean
        Try
            If pc = "" Then Return False
            ' Environment variables are expanded only when a decoded marker is present.
            If InStr(pc, StringDecryptor.Decode("¬©¡Ø×Û­¿ØÒ¦Û", 1)) > 0 Then pc = Environment.ExpandEnvironmentVariables(pc)

            ' One decoded substring is swapped for another before any parsing.
            If InStr(pc, StringDecryptor.Decode(".Yj", 5), CompareMethod.Binary) > 0 Then pc = pc.Replace(StringDecryptor.Decode(".Yj", 4), StringDecryptor.Decode("­jY", 8))

            ' For commands containing a decoded marker, ExtractPath isolates the path. A result
            ' matching the path pattern is judged by PathExists. Otherwise, or after a logged
            ' error, evaluation falls through with the extracted text now in pc.
            If InStr(pc.ToLower, StringDecryptor.Decode("ª¶«C", 0), CompareMethod.Binary) > 0 Then
                Try
                    pc = ExtractPath(pc)

                    If pc = "" Then Return Not ExistsInPath(pc)

                    If Trim(Regex.Match(pc, _pathPattern).ToString) <> String.Empty Then Return Not PathExists(pc)
                Catch ex As Exception
                    ErrorLogger.SuppressWithFlag(ex, True)
                End Try
            End If

            ' The remaining checks need exactly two pieces after splitting on a decoded pattern
            ' and more than three characters; anything else is not flagged.
            If Regex.Split(pc, StringDecryptor.Decode("\=", 1)).Length <> 2 OrElse pc.Length <= 3 Then Return False

            ' A command that exists as a whole, or is not drive-rooted (see PathExists), is not
            ' flagged.
            If Not PathExists(pc) Then
                Dim filePath As String = Trim(Regex.Match(pc, _pathPattern).ToString)        ' Поиск пути до файла

                ' If the pattern finds an existing path inside the command, the command is not
                ' flagged.
                If PathExists(filePath) Then Return False    ' проверка нашёл ли движок путь в строке

                Try
                    ' Counting parts as Byte means more than 255 dot-separated parts overflow; the
                    ' catch below logs this and evaluation moves on to the regex check.
                    Dim partCount As Byte = CByte(pc.Split(New Char() {"."c}).Length)
                    If partCount > 1 Then
                        ' The extracted path is refined only when the last dot-separated part
                        ' lacks a decoded token; otherwise the result is False.
                        If InStr(Trim(pc.Split(New Char() {"."c})(partCount - 1)), StringDecryptor.Decode("ð¿¯ýø­Ù¬­×Ú­", 2)) = 0 Then
                            ' When a decoded marker appears in filePath, both lines cut it before
                            ' a decoded split pattern and rematch the path pattern on what
                            ' remains.
                            If InStr(filePath, StringDecryptor.Decode(".·Bý", 5), CompareMethod.Binary) > 0 Then filePath = Regex.Split(filePath, StringDecryptor.Decode("±]ù" & ChrW(&H201D) & "Œjd}†", 2))(0) : filePath = Trim(Regex.Match(filePath, _pathPattern).ToString)
                            If InStr(filePath, StringDecryptor.Decode("­jjT»­­×", 7)) > 0 Then filePath = Regex.Split(filePath, StringDecryptor.Decode("±]ù" & ChrW(&H201D) & "Œjd}†", 2))(0) : filePath = Trim(Regex.Match(filePath, _pathPattern).ToString)

                            ' Suppose the bare file name contains a decoded token, and matching
                            ' the pattern on a decoded prefix plus that name does not return the
                            ' name with a decoded leading character. Then the extension is
                            ' stripped and the pattern rematched.
                            If InStr(Path.GetFileNameWithoutExtension(filePath), StringDecryptor.Decode(",¿.çÒ´ùÙÕýØÛÕ", 4)) > 0 AndAlso Trim(Regex.Match(StringDecryptor.Decode("¸ØÙÒÙÖj¬Ù¿­´¤Õ×ÑÖßØ©ÙÙ­¢Û°°ßÛ»", 5) & Path.GetFileNameWithoutExtension(filePath), _pathPattern).ToString).ToLower <> StringDecryptor.Decode(",", 1) & Path.GetFileNameWithoutExtension(filePath).ToLower Then
                                filePath = Trim(Regex.Match(filePath.Replace(Path.GetExtension(filePath), ""), _pathPattern).ToString)
                            End If

                            ' Нашёл ли движок путь до файла в строке
                            If filePath <> "" Then
                                If PathExists(filePath) Then Return False
                                Return True
                            End If
                        End If
                        Return False
                    End If
                Catch ex As Exception
                    ErrorLogger.SuppressWithFlag(ex, True)
                End Try

                Try
                    ' Reached for commands without dots or after an exception above. Matching
                    ' commands that have an extension not ending in a decoded token are passed.
                    ' Otherwise, if a decoded character is absent, the first whitespace-separated
                    ' word up to any semicolon is tested for existence.
                    If Regex.IsMatch(pc, StringDecryptor.Decode("ÎÝÎÒÖßÎ×-ÝÎÝÙÝâèÜ®ÍÙÝÎ­Ô­Þ±¦òò¿¢7«§¹ßÎ¯Ôj¥ÈÍ­ÈÜ°±Ý", 0)) Then
                        If Not pc.EndsWith(StringDecryptor.Decode("ßÙ¦³¿·", 5)) AndAlso Path.HasExtension(pc) Then Return False
                        If InStr(pc, StringDecryptor.Decode("|", 8), CompareMethod.Binary) = 0 Then
                            pc = Regex.Split(pc, StringDecryptor.Decode("\s+", 4))(0) : pc = pc.Split(New Char() {";"c})(0)
                            If PathExists(pc) Then Return False
                            Return True
                        End If
                    End If
                    Return False
                Catch
                    Return False
                End Try

            Else
                Return False
            End If

        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Treats any string whose second character is not a colon as existing, so only drive-rooted
    ''' paths hit the disk. For example, "notepad" gives True, while "C:\none.exe" gives False
    ''' unless it exists. Null, empty and one-character strings give False, as do errors.
    ''' </summary>
    Private Function PathExists(ByVal pc As String) As Boolean
        Try
            ' Строка пустая
            If String.IsNullOrEmpty(pc) Then Return False

            ' Строка содержит менее двух символов
            If pc.Length < 2 Then Return False

            ' Строка не путь
            If pc(1) <> ":"c Then Return True

            ' Проверка наличия пути на файл или директорию
            If File.Exists(pc) OrElse Directory.Exists(pc) Then Return True

        Catch ex As Exception
            ErrorLogger.Suppress(ex)
        End Try

        Return False
    End Function

    ''' <summary>
    ''' Finds the environment entry whose lower-cased name matches a decoded name; the last match
    ''' wins. It splits that value on semicolons and tests each entry joined with pc through
    ''' PathExists, picking one of two decoded joiners by how the entry ends. With no such variable,
    ''' the single empty entry is still tested.
    ''' </summary>
    Public Function ExistsInPath(ByVal pc As String) As Boolean
        Dim pathValue As String = ""
        Dim env As System.Collections.IDictionary = Environment.GetEnvironmentVariables()
        For Each de As System.Collections.DictionaryEntry In env
            If de.Key.ToString.ToLower = StringDecryptor.Decode("«¤Ê×Ý", 1) Then pathValue = CStr(de.Value)
        Next

        For Each p As String In pathValue.Split(New Char() {";"c})
            Dim candidate As String
            If p.EndsWith(StringDecryptor.Decode("\", 8)) Then candidate = p & pc Else candidate = p & StringDecryptor.Decode("\", 3) & pc
            If PathExists(candidate) Then Return True
        Next
        Return False
    End Function

    ''' <summary>
    '''     Реализация родительского пути
    ''' </summary>
    Private Function GetWindowsRoot() As String
        ' Takes the parent of the parent of the system folder: "C:\Windows\System32" gives
        ' "C:\Windows", then "C:\". ExtractPath uses its first character as the drive letter.
        Return Directory.GetParent(Directory.GetParent(Environment.SystemDirectory).ToString).ToString
    End Function

End Module
