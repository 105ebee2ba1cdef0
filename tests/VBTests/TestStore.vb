''' <summary>
''' Empties the run's own home folder and registry store (test.runsettings names them) before the
''' first registry call, and works in a folder of its own.
''' </summary>
<SetUpFixture>
Public Class TestStore
    Public Shared Home As String = Environment.GetEnvironmentVariable("HOME")

    <OneTimeSetUp>
    Public Sub UseOwnStore()
        Dim root As String = Path.GetDirectoryName(Home)
        If Directory.Exists(root) Then Directory.Delete(root, True)
        Directory.CreateDirectory(Path.Combine(root, "work"))
        Directory.CreateDirectory(Environment.GetEnvironmentVariable("MONO_REGISTRY_PATH"))
        Environment.CurrentDirectory = Path.Combine(root, "work")
    End Sub
End Class
