''' <summary>
''' Empties the run's own home folder and registry store (test.runsettings names them) before the
''' first registry call, puts the Windows programs' stand-ins first on PATH, and works in a new
''' folder of its own.
''' </summary>
<SetUpFixture>
Public Class TestStore
    Public Shared Home As String = Environment.GetEnvironmentVariable("HOME")

    <OneTimeSetUp>
    Public Sub UseOwnStore()
        For Each folder As String In {Home, Environment.GetEnvironmentVariable("MONO_REGISTRY_PATH")}
            If Directory.Exists(folder) Then Directory.Delete(folder, True)
            Directory.CreateDirectory(folder)
        Next
        Dim stubs As String = Path.GetFullPath(Path.Combine(TestContext.CurrentContext.TestDirectory, "..", "..", "..", "..", "..", "stubs", "bin"))
        Environment.SetEnvironmentVariable("PATH", stubs & Path.PathSeparator & Environment.GetEnvironmentVariable("PATH"))
        Environment.CurrentDirectory = Directory.CreateDirectory(Path.Combine(Path.GetDirectoryName(Home), "work-" & Guid.NewGuid().ToString("N"))).FullName
    End Sub

    ' Empties the machine's, the user's and the classes' roots of the run's store.
    Public Shared Sub EmptyRegistry()
        For Each root As RegistryKey In {Registry.LocalMachine, Registry.CurrentUser, Registry.ClassesRoot}
            For Each name As String In root.GetValueNames()
                root.DeleteValue(name)
            Next
            For Each name As String In root.GetSubKeyNames()
                root.DeleteSubKeyTree(name)
            Next
        Next
    End Sub
End Class
