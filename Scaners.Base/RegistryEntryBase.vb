Imports Microsoft.Win32

Public MustInherit Class RegistryEntryBase
    Inherits BackgroundScanner(Of ActionArgs)

    Private ReadOnly _random As New Random(Date.Now.Millisecond)

    Protected Const IsEnabled As Boolean = True

#Region "Свойства"
    Protected _baseKeyName, _subKeyName As String

    Public ReadOnly Property Finished As Integer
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
    ''' <param name="tkeys">Раздел подключа для проверки</param>
    Protected Function IsEmptyKey(reg As RegistryKey, tkeys As String) As Boolean
        SyncLock GetType(RegistryEntryBase)

            Try
                ' Запросим ключы-тразметки
                Using tkey = reg.OpenSubKey(tkeys, False)
                    If tkey IsNot Nothing AndAlso tkey.SubKeyCount = 0 Then
                        If tkey.ValueCount < 2 AndAlso tkey.GetValue("", "") = "" Then
                            For Each tvn As String In tkey.GetValueNames()
                                If tvn <> "" Then Return False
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
    ''' <param name="tkeys">Раздел подключа для проверки</param>
    Protected Function IsEmptyKeyStrict(reg As RegistryKey, tkeys As String) As Boolean
        SyncLock GetType(RegistryEntryBase)
            Dim tkey As RegistryKey = Nothing

            Try
                ' Запросим ключы-тразметки
                tkey = reg.OpenSubKey(tkeys, False)
                If tkey Is Nothing Then Return False


                If tkey.ValueCount < 2 AndAlso tkey.GetValue("", Nothing) Is Nothing Then
                    For Each tvn As String In tkey.GetValueNames()
                        If tvn <> "" Then Return False
                    Next
                    Return True
                End If

            Catch ex As AbortException
                Throw
            Catch ex As Exception
                ErrorLogger.Suppress(ex)
            Finally
                If tkey IsNot Nothing Then tkey.Close()
            End Try

            Return False

        End SyncLock
    End Function

    ''' <summary>
    '''     Создаёт и отдаёт объект-проверку
    ''' </summary>
    Protected Sub AddEntry(p As String, r As String, pk As String, rk As String, v As String)
        Me.AddEntry(p, r, pk, rk, v, Nothing)
    End Sub

    ''' <summary>
    '''     Создаёт и отдаёт объект-проверку
    ''' </summary>
    Protected Sub AddEntry(p As String, r As String, pk As String, rk As String, v As String, vn As String)
        _entryCount += 1
        If _entryCount > Finished Then ' Периодически будем обновлять базу исключений в сканере
            _entryCount = 0
            Throw New AbortException With {.StoppedByUser = True}
        End If

        ' Сформируем строку-проверку:
        Dim tca As New ActionArgs(p, r, pk, rk, v, vn)

        ' Проверка на наличие разрешения без проверки на деактивацию
        If ExclusionList.IsExcluded(p, r) Then Exit Sub

        tca.ct = True

        ' Добавим объект
        ReportProgress(tca)
    End Sub
#End Region

End Class
