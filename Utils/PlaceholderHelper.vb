''' <summary>
''' Holds NoOpAction, which takes two strings and does nothing.
''' </summary>
Public Module PlaceholderHelper
    Public Sub NoOpAction(ByVal sFirst As String, ByVal sSecond As String)

    End Sub
End Module
