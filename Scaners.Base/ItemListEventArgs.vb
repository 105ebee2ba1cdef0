''' <summary>
''' Event arguments that carry a list of result items to handlers.
''' </summary>
Public Class ItemListEventArgs(Of TResult)
	Inherits EventArgs

	Public Items As List(Of TResult)

	Public Sub New(ByVal items As List(Of TResult))
		Me.Items = items
	End Sub
End Class
