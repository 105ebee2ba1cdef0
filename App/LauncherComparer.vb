''' <summary>
''' Orders launchers by their names.
''' </summary>
Public Class LauncherComparer
    Implements IComparer(Of Interfaces.IProgramsLauncherIcon)

    Public Function Compare(ByVal x As Interfaces.IProgramsLauncherIcon, ByVal y As Interfaces.IProgramsLauncherIcon) As Integer Implements IComparer(Of Interfaces.IProgramsLauncherIcon).Compare
        ' Culture-sensitive, so the order follows the current culture's rules. A Nothing Name
        ' sorts before any other name.
        Return String.Compare(x.Name, y.Name, StringComparison.CurrentCulture)
    End Function
End Class
