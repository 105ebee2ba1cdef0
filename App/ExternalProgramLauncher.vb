' Implements IProgramsLauncher by starting one external target through Process.Start with a fixed
' string. Name and Description are plain StringLookup results with no SG.Tr call.
Imports Interfaces

Public Class ExternalProgramLauncher
    Implements IProgramsLauncher

    Public ReadOnly Property Name As String Implements IProgramsLauncher.Name
        Get
            Return StringLookup.a("¢", 1)
        End Get
    End Property

    Public ReadOnly Property Description As String Implements IProgramsLauncher.Description
        Get
            Return StringLookup.a("µ", 8)
        End Get
    End Property

    Public Sub Launch() Implements IProgramsLauncher.Launch
        ' Process.Start throws if the target cannot be started, and nothing here catches that.
        System.Diagnostics.Process.Start(StringLookup.a("≥", 3))
    End Sub

End Class
