''' <summary>
''' One registry entry a scanner found, with the values AddEntry was given; ct marks it to be acted on.
''' </summary>
Public Class ActionArgs
    Inherits EventArgs

    Public ReadOnly p, r, pk, rk, v, vn As String
    Public ct As Boolean

    Public Sub New(ByVal p As String, ByVal r As String, ByVal pk As String, ByVal rk As String, ByVal v As String, ByVal vn As String)
        Me.p = p
        Me.r = r
        Me.pk = pk
        Me.rk = rk
        Me.v = v
        Me.vn = vn
    End Sub
End Class
