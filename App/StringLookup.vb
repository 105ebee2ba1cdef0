''' <summary>
''' Looks up the part's hidden strings. No table ships with the part, so a string comes back as given.
''' </summary>
Friend Class StringLookup
    Friend Shared Function a(ByVal value As String, ByVal index As Integer) As String
        Return value
    End Function
End Class
