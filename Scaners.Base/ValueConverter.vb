Public Module ValueConverter
    ''' <summary>
    ''' The value's text; a missing value stays Nothing.
    ''' </summary>
    Public Function Cast(ByVal value As Object) As String
        If value Is Nothing Then Return Nothing
        Return value.ToString()
    End Function
End Module
