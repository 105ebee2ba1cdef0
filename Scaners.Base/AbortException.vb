''' <summary>
''' Ends a scan; StoppedByUser tells a stop asked for from one forced by the application.
''' </summary>
Public Class AbortException
    Inherits Exception

    Public StoppedByUser As Boolean
End Class
