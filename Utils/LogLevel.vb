''' <summary>
''' Logging verbosity levels, ordered from Off (0) up to Debug (4).
''' </summary>
Public Enum LogLevel As Integer
    Off
    ErrorLevel
    Warning
    Info
    Debug
End Enum
