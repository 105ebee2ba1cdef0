Imports System.IO

Public Module ExclusionList

#Region "Переменные"
    Private Const ExclusionFileName As String = "ffexcl.dtw"

    ''' <summary>
    '''     Признак изменения данных для записи
    ''' </summary>
    Private _needSave As Boolean

    ''' <summary>
    '''     Список объектов-исключений для проверок
    '''     запись в формате Name/Version
    ''' </summary>
    Private _items As List(Of String)
#End Region

#Region "Методы"
    '''<summary>
    ''' Проверяет наличие в списке объекта исключений
    '''</summary>
    '''<param name="name">Название объекта-исключения</param>
    '''<param name="version">Версия объекта-исключения</param>
    ''' <returns>True, если объект есть в списке, иначе False</returns>
    Public Function IsExcluded(name As String, version As String) As Boolean
        Return _items.Contains(name & "/"c & version)
    End Function

    ''' <summary>
    '''     Добавляем информацию в список объектов-исключений
    ''' </summary>
    ''' <param name="name">Name</param>
    ''' <param name="version">Version</param>
    Public Sub AddExclusion(name As String, version As String)
        _items.Add(name & "/"c & version)
        _needSave = True
    End Sub

    ''' <summary>
    '''     Загружает список одобрений
    ''' </summary>
    Public Sub Load(folder As String)
        Try
            If _items IsNot Nothing Then Exit Sub
            Dim filePath As String = folder & "\"c & StringDecryptor.Decode("Øé­Û¿­j", 2)
            If File.Exists(filePath) Then
                Using sr As New StreamReader(filePath)
                    Dim content As String = sr.ReadToEnd

                    _items = CType(BinarySerializer.Deserialize(content), List(Of String))
                End Using
            Else
                _items = New List(Of String)
            End If

        Catch ex As Exception
            ErrorLogger.Suppress(ex)
            _items = New List(Of String)

        End Try
    End Sub

    ''' <summary>
    '''     Сохраняет список одобрений
    ''' </summary>
    Public Sub Save(folder As String)
        Try
            If _items Is Nothing OrElse Not _needSave Then Exit Sub
            Using sw As New StreamWriter(folder & "\"c & StringDecryptor.Decode("Øé­Û¿­j", 2), False)
                sw.Write(BinarySerializer.Serialize(_items))
            End Using
            _items = Nothing
        Catch ex As Exception
            ErrorLogger.Suppress(ex)
        End Try
    End Sub
#End Region

End Module
