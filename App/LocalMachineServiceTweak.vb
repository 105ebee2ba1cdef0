' Maps a local-machine registry flag to an on/off IBooleanTweaker. IsFlagSet answers the getter
' and SetFlag performs the set, both on RegistryFlagHelper after _baseKey is pointed at
' Registry.LocalMachine. The title and description use SG.Tr numbers 2412 and 2413.
Imports Microsoft.Win32
Imports Interfaces
Imports Localizator

Public Class LocalMachineServiceTweak
    Inherits RegistryTweakBase
    Implements IBooleanTweaker

#Region "description"

    Public ReadOnly Property Title As String Implements IBooleanTweaker.Name
        Get
            Return SG.Tr(StringLookup.a("", 2), 2412, New Object() {})
        End Get
    End Property
    Public ReadOnly Property Description As String Implements IBooleanTweaker.Description
        Get
            Return SG.Tr(StringLookup.a("", 8), 2413, New Object() {})
        End Get
    End Property

#End Region

#Region "Tweak"

    Public Property Enabled As Boolean Implements IBooleanTweaker.Value
        Get
            RegistryTweakBase._baseKey = Registry.LocalMachine
            Return RegistryTweakBase.RegistryFlagHelper.IsFlagSet(StringLookup.a("", 6), StringLookup.a("", 5))

        End Get
        Set(ByVal value As Boolean)
            RegistryTweakBase._baseKey = Registry.LocalMachine
            ' SetFlag receives the Boolean unchanged, with no inversion, unlike the inverted
            ' local-machine tweak, which writes 0 for enabled.
            RegistryTweakBase.RegistryFlagHelper.SetFlag(StringLookup.a("", 1), StringLookup.a("", 4), value)

        End Set
    End Property


#End Region

End Class
