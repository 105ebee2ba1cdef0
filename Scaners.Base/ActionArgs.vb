''' <summary>
''' One registry entry a scanner found, with the values AddEntry was given; Checked marks it to be acted on.
''' </summary>
Public Class ActionArgs
    Inherits EventArgs

    Public ReadOnly RootKeyName, KeyPath, ValueName, ValueData, Description, Tag As String
    Public Checked As Boolean

    Public Sub New(ByVal rootKeyName As String, ByVal keyPath As String, ByVal valueName As String, ByVal valueData As String, ByVal description As String, ByVal tag As String)
        Me.RootKeyName = rootKeyName
        Me.KeyPath = keyPath
        Me.ValueName = valueName
        Me.ValueData = valueData
        Me.Description = description
        Me.Tag = tag
    End Sub
End Class
