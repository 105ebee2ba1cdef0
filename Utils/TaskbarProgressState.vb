''' <summary>
''' Taskbar progress states, given as bit values for ITaskbarList3.SetProgressState.
''' </summary>
Public Enum TaskbarProgressState As Integer
    NoProgress = 0
    Indeterminate = 1
    Normal = 2
    [Error] = 4
    Paused = 8
End Enum
