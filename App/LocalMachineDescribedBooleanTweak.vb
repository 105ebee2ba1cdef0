' Treats two local-machine registry settings as one on/off IBooleanTweaker, with its title and
' description from SG.Tr numbers 2401 and 2402. Enabled comes from a single
' RegistryFlagHelper.IsZeroValueMatch check. A set pushes the same value through
' RegistryFlagHelper.SetZeroFlag twice, one call after the other.
Imports Microsoft.Win32
Imports Interfaces
Imports Localizator

Public Class LocalMachineDescribedBooleanTweak
    Inherits RegistryTweakBase
    Implements IBooleanTweaker

#Region "description"

    Public ReadOnly Property Title As String Implements IBooleanTweaker.Name
        Get
            Return SG.Tr(StringLookup.a("", 0), 2401, New Object() {})

        End Get
    End Property
    Public ReadOnly Property Description As String Implements IBooleanTweaker.Description
        Get
            Return SG.Tr(StringLookup.a("", 3), 2402, New Object() {})
        End Get
    End Property

#End Region

#Region "Tweak"

    Public Property Enabled As Boolean Implements IBooleanTweaker.Value
        Get
            RegistryTweakBase._baseKey = Registry.LocalMachine
            Return RegistryTweakBase.RegistryFlagHelper.IsZeroValueMatch(True, StringLookup.a("", 5), StringLookup.a("", 1))

        End Get
        Set(ByVal value As Boolean)
            RegistryTweakBase._baseKey = Registry.LocalMachine
            ' These two writes run in sequence with nothing grouping them, so if the first throws,
            ' the second never runs and only part of the change is applied.
            RegistryTweakBase.RegistryFlagHelper.SetZeroFlag(True, StringLookup.a("", 8), StringLookup.a("", 4), value)
            RegistryTweakBase.RegistryFlagHelper.SetZeroFlag(True, StringLookup.a("", 3), StringLookup.a("", 3), value)
        End Set
    End Property

#End Region

End Class
