Imports Microsoft.Win32

Public MustInherit Class RegistryEntryBase
    Inherits BackgroundScanner(Of ActionArgs)

    Private ReadOnly _random As New Random(Date.Now.Millisecond)

    Protected Const IsEnabled As Boolean = True

#Region "Свойства"
    Protected _baseKeyName, _subKeyName As String

    Public ReadOnly Property RefreshLimit As Integer
        Get
            If _refreshLimit = 0 Then
                _refreshLimit = 20 + _random.Next(25) ' рандомизируем порог обновления
            End If
            Return _refreshLimit
        End Get
    End Property

    Private _entryCount, _refreshLimit As Integer ' int - ноль автоматически

    Protected _rootKey As RegistryKey ' Ключ последнего под шага сканера
#End Region

#Region "Методы"
    ''' <summary>
    '''     Проверяет раздел реестры на наличие старой разметки по двежым ключом
    ''' </summary>
    ''' <param name="reg">Корневой раздел реестра</param>
    ''' <param name="keyPath">Раздел подключа для проверки</param>
    Protected Function IsEmptyKey(reg As RegistryKey, keyPath As String) As Boolean
        SyncLock GetType(RegistryEntryBase)

            Try
                ' Запросим ключы-тразметки
                Using key = reg.OpenSubKey(keyPath, False)
                    If key IsNot Nothing AndAlso key.SubKeyCount = 0 Then
                        If key.ValueCount < 2 AndAlso key.GetValue("", "") = "" Then
                            For Each valueName As String In key.GetValueNames()
                                If valueName <> "" Then Return False
                            Next
                            Return True
                        End If
                        Return False
                    End If
                End Using

            Catch ex As AbortException
                Throw
            Catch ex As Exception
                ErrorLogger.Suppress(ex)
            End Try

            Return False

        End SyncLock
    End Function

    ''' <summary>
    '''     Проверяет раздел реестры на наличие старой разметки по одному ключу
    ''' </summary>
    ''' <param name="reg">Корневой раздел реестра</param>
    ''' <param name="keyPath">Раздел подключа для проверки</param>
    Protected Function IsEmptyKeyStrict(reg As RegistryKey, keyPath As String) As Boolean
        SyncLock GetType(RegistryEntryBase)
            Dim key As RegistryKey = Nothing

            Try
                ' Запросим ключы-тразметки
                key = reg.OpenSubKey(keyPath, False)
                If key Is Nothing Then Return False


                If key.ValueCount < 2 AndAlso key.GetValue("", Nothing) Is Nothing Then
                    For Each valueName As String In key.GetValueNames()
                        If valueName <> "" Then Return False
                    Next
                    Return True
                End If

            Catch ex As AbortException
                Throw
            Catch ex As Exception
                ErrorLogger.Suppress(ex)
            Finally
                If key IsNot Nothing Then key.Close()
            End Try

            Return False

        End SyncLock
    End Function

    ''' <summary>
    '''     Создаёт и отдаёт объект-проверку
    ''' </summary>
    Protected Sub AddEntry(rootKeyName As String, keyPath As String, valueName As String, valueData As String, description As String)
        Me.AddEntry(rootKeyName, keyPath, valueName, valueData, description, Nothing)
    End Sub

    ''' <summary>
    '''     Создаёт и отдаёт объект-проверку
    ''' </summary>
    Protected Sub AddEntry(rootKeyName As String, keyPath As String, valueName As String, valueData As String, description As String, tag As String)
        _entryCount += 1
        If _entryCount > RefreshLimit Then ' Периодически будем обновлять базу исключений в сканере
            _entryCount = 0
            Throw New AbortException With {.StoppedByUser = True}
        End If

        ' Сформируем строку-проверку:
        Dim entry As New ActionArgs(rootKeyName, keyPath, valueName, valueData, description, tag)

        ' Проверка на наличие разрешения без проверки на деактивацию
        If ExclusionList.IsExcluded(rootKeyName, keyPath) Then Exit Sub

        entry.Checked = True

        ' Добавим объект
        ReportProgress(entry)
    End Sub
#End Region

End Class
