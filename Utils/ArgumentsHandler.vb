''' <summary>
''' Delegate for handlers that receive all their arguments in one untyped object array.
''' </summary>
Public Delegate Sub ArgumentsHandler(ByVal parameters As Object())
