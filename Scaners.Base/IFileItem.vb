' Contract for a scan result shown in a list view. It supplies row fields, column headers and a
' context menu, and carries check and selection state.
Imports System.Windows.Forms

Public Interface IFileItem

    ''' <summary>
    '''     Ключ
    ''' </summary>
    ReadOnly Property Location As String

    ''' <summary>
    '''     Заголовок
    ''' </summary>
    ReadOnly Property Description As String

    ''' <summary>
    '''     Описание
    ''' </summary>
    ReadOnly Property FileName As String

    ReadOnly Property MenuOptions As ContextMenu

    Function GetFields() As String()

    Function GetColumns() As ColumnHeader()

    ReadOnly Property IsFolder As Boolean

    Property Checked As Boolean

    Property Selected As Boolean

End Interface
