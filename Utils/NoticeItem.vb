''' <summary>
''' Holds one notification: its display text, a LogLevel priority, an optional URL and a callback,
''' which is either a parameterless MethodInvoker or an ArgumentsHandler with stored arguments. Each
''' constructor fills only its own subset of fields, and the rest keep their defaults. A notice
''' therefore starts active and dismissible, with ExpiresAt at DateTime.MaxValue, unless a caller
''' changes those public fields afterwards.
''' </summary>
Public Class NoticeItem
    Public Title As String
    Public Priority As LogLevel
    Public Url As String
    Public Detail As String
    Public Footer As String
    Public Action As MethodInvoker
    Public Handler As ArgumentsHandler
    Public Arguments As Object()
    Public IsActive As Boolean = True
    Public IsDismissible As Boolean = True
    Public ExpiresAt As DateTime = DateTime.MaxValue

    ''' <summary>
    ''' Sets Handler and Arguments but leaves Action Nothing; when the call passes no trailing
    ''' arguments, ParamArray supplies an empty array, not Nothing.
    ''' </summary>
    Public Sub New(ByVal sTitle As String, ByVal level As LogLevel, ByVal sUrl As String, ByVal sDetail As String, ByVal sFooter As String, ByVal argsHandler As ArgumentsHandler, ByVal ParamArray args As Object())
        Me.Title = sTitle
        Me.Priority = level
        Me.Url = sUrl
        Me.Detail = sDetail
        Me.Footer = sFooter
        Me.Handler = argsHandler
        Me.Arguments = args
    End Sub
    Public Sub New(ByVal sTitle As String, ByVal level As LogLevel, ByVal sUrl As String, ByVal sDetail As String, ByVal sFooter As String, ByVal invoker As MethodInvoker)
        Me.Title = sTitle
        Me.Priority = level
        Me.Url = sUrl
        Me.Detail = sDetail
        Me.Footer = sFooter
        Me.Action = invoker
    End Sub
    Public Sub New(ByVal sTitle As String, ByVal level As LogLevel, ByVal sUrl As String, ByVal sDetail As String, ByVal sFooter As String, ByVal invoker As MethodInvoker, ByVal bDismissible As Boolean)
        Me.Title = sTitle
        Me.Priority = level
        Me.Url = sUrl
        Me.Detail = sDetail
        Me.Footer = sFooter
        Me.Action = invoker
        IsDismissible = bDismissible
    End Sub
    ''' <summary>
    ''' Protected, so only derived types can create a notice with every field left at its default.
    ''' </summary>
    Protected Sub New()

    End Sub
    ''' <summary>
    ''' Footer and both callbacks stay Nothing, so consumers must handle a notice with no action.
    ''' </summary>
    Public Sub New(ByVal sTitle As String, ByVal level As LogLevel, ByVal sUrl As String, ByVal sDetail As String)
        Me.Title = sTitle
        Me.Priority = level
        Me.Url = sUrl
        Me.Detail = sDetail
    End Sub
End Class
