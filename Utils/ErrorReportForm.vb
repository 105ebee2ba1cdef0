''' <summary>
''' Shows an error's message and the exception's text, with a button that closes it.
''' </summary>
Public Class ErrorReportForm
    Inherits Form

    Public Sub New(ByVal appName As String, ByVal exc As Exception, ByVal message As String)
        Text = appName
        ClientSize = New Size(520, 320)
        Dim details As New TextBox()
        details.Multiline = True
        details.ReadOnly = True
        details.ScrollBars = ScrollBars.Both
        details.Dock = DockStyle.Fill
        details.Text = message & Environment.NewLine & Environment.NewLine & exc.ToString()
        Dim closeButton As New Button()
        closeButton.Text = "Close"
        closeButton.Dock = DockStyle.Bottom
        closeButton.DialogResult = DialogResult.Cancel
        ' The bottom-docked button is added last, so it is laid out first and keeps its strip
        ' while the text box fills what remains.
        Controls.Add(details)
        Controls.Add(closeButton)
        ' Escape and the button both close the dialog with Cancel.
        CancelButton = closeButton
    End Sub
End Class
