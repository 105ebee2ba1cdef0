' Turns a local-machine integer registry value into an on/off IBooleanTweaker through
' RegistryIntHelper, after pointing _baseKey at Registry.LocalMachine. The title and description
' come from SG.Tr numbers 2409 and 2410.
Imports Microsoft.Win32
Imports Interfaces
Imports Localizator

Public Class LocalMachineDwordTweak
    Inherits RegistryTweakBase
    Implements IBooleanTweaker


#Region "description"

    Public ReadOnly Property Title As String Implements IBooleanTweaker.Name
        Get
            Return SG.Tr(StringLookup.a("", 7), 2409, New Object() {})
        End Get
    End Property
    Public ReadOnly Property Description As String Implements IBooleanTweaker.Description
        Get
            Return SG.Tr(StringLookup.a("", 5), 2410, New Object() {})
        End Get
    End Property
#End Region

#Region "Tweak"

    Public Property Enabled As Boolean Implements IBooleanTweaker.Value
        Get
            RegistryTweakBase._baseKey = Registry.LocalMachine
            Dim tmp As Integer = RegistryTweakBase.RegistryIntHelper.GetIntValue(StringLookup.a("", 6), StringLookup.a("", 4))
            ' Any nonzero integer reads as enabled: a stored 3, 1 or -1 each gives True, and only
            ' 0 gives False.
            Return Convert.ToBoolean(tmp)

        End Get
        Set(ByVal value As Boolean)
            ' Enabling writes 3 rather than 1 and disabling writes 0. A stored 3 reads back as
            ' enabled because the getter only tests for nonzero.
            Dim _value As Integer = If(value = True, 3, 0)

            RegistryTweakBase._baseKey = Registry.LocalMachine
            RegistryTweakBase.RegistryIntHelper.SetIntValue(StringLookup.a("", 6), StringLookup.a("", 5), _value)
        End Set
    End Property
#End Region

End Class
