''' <summary>
''' Builds a notice from the given texts and attaches an action that opens a stored update-site
''' address. The constructor fills the inherited notice fields, and OpenUpdateSite reads
''' m_sUpdateSiteUrl only when the action runs, so setting that field last is enough.
''' </summary>
Public Class LinkNotice
    Inherits NoticeItem

    Private ReadOnly m_sUpdateSiteUrl As String


    Private Sub OpenUpdateSite()
        Dim siteUri As Uri = Nothing
        ' Only absolute http or https addresses reach explorer.exe; anything else does nothing.
        If Uri.TryCreate(m_sUpdateSiteUrl, UriKind.Absolute, siteUri) AndAlso _
            (siteUri.Scheme = Uri.UriSchemeHttp OrElse siteUri.Scheme = Uri.UriSchemeHttps) Then
            System.Diagnostics.Process.Start("explorer.exe", siteUri.AbsoluteUri)
        End If
    End Sub

    Public Sub New(ByVal sTitle As String, ByVal level As LogLevel, ByVal sUrl As String, ByVal sDetail As String, ByVal sUpdateSiteUrl As String, ByVal sFooter As String, ByVal bDismissible As Boolean, ByVal dateLimit As DateTime)
        Me.ExpiresAt = dateLimit
        Me.Title = sTitle
        Me.Priority = level
        Me.Url = sUrl
        Me.Detail = sDetail
        Me.Footer = sFooter
        IsDismissible = bDismissible
        Me.Action = New MethodInvoker(AddressOf OpenUpdateSite)
        m_sUpdateSiteUrl = sUpdateSiteUrl
    End Sub
End Class
