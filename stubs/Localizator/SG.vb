' Stand-in for the maker's localisation library, which is not to be had: there are no
' translation tables, so every text comes back in its source language.
Namespace Localizator
    Public Class SG
        Public Shared Function Tr(ByVal text As String, ByVal id As Integer) As String
            Return text
        End Function

        Public Shared Function Tr(ByVal text As String, ByVal id As Integer, ByVal ParamArray args As Object()) As String
            Return String.Format(text, args)
        End Function
    End Class
End Namespace
