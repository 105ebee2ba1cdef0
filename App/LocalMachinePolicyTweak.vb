' Presents a local-machine registry string setting as an on/off IBooleanTweaker. Enabled is true
' when RegistryStringHelper.IsStringValueEqual reports a match, and a set passes the Boolean, with
' three StringLookup.a strings, to RegistryStringHelper.SetStringValue. The title and description
' use SG.Tr numbers 2405 and 2406.
Imports Microsoft.Win32
Imports Interfaces
Imports Localizator

Public Class LocalMachinePolicyTweak
    Inherits RegistryTweakBase
    Implements IBooleanTweaker

#Region "description"

    Public ReadOnly Property Title As String Implements IBooleanTweaker.Name
        Get
            Return SG.Tr(StringLookup.a("", 1), 2405, New Object() {})
        End Get
    End Property
    Public ReadOnly Property Description As String Implements IBooleanTweaker.Description
        Get
            Return SG.Tr(StringLookup.a("", 6), 2406, New Object() {})
        End Get
    End Property

#End Region

#Region "Tweak"

    Public Property Enabled As Boolean Implements IBooleanTweaker.Value
        Get
            RegistryTweakBase._baseKey = Registry.LocalMachine
            Return RegistryTweakBase.RegistryStringHelper.IsStringValueEqual(StringLookup.a("", 0), StringLookup.a("", 5), StringLookup.a("", 2))

        End Get
        Set(ByVal value As Boolean)
            ' The hive is reassigned before the write instead of relying on the getter's
            ' assignment, so a set called on its own still uses Registry.LocalMachine.
            RegistryTweakBase._baseKey = Registry.LocalMachine
            RegistryTweakBase.RegistryStringHelper.SetStringValue(StringLookup.a("", 3), StringLookup.a("", 1), StringLookup.a("", 8), value)

        End Set
    End Property
#End Region

End Class
