' Exposes one current-user registry flag as an on/off IBooleanTweaker. Enabled reads through
' RegistryFlagHelper.IsFlagSet and writes through RegistryFlagHelper.SetFlag, and the title and
' description come from SG.Tr with the numbers 2414 and 2415.
Imports Microsoft.Win32
Imports Interfaces
Imports Localizator

Public Class CurrentUserBooleanTweak
    Inherits RegistryTweakBase
    Implements IBooleanTweaker

#Region "description"


    Public ReadOnly Property Title As String Implements IBooleanTweaker.Name
        Get
            Return SG.Tr(StringLookup.a("", 7), 2414, New Object() {})
        End Get
    End Property
    Public ReadOnly Property Description As String Implements IBooleanTweaker.Description
        Get
            Return SG.Tr(StringLookup.a("", 5), 2415, New Object() {})
        End Get
    End Property
#End Region

#Region "Tweak"
    Public Property Enabled As Boolean Implements IBooleanTweaker.Value
        Get
            ' Both accessors assign Registry.CurrentUser to RegistryTweakBase._baseKey just before
            ' the helper call, so each get or set picks its hive itself instead of relying on an
            ' earlier access.
            RegistryTweakBase._baseKey = Registry.CurrentUser
            Return RegistryTweakBase.RegistryFlagHelper.IsFlagSet(StringLookup.a("", 3), StringLookup.a("", 2))
        End Get
        Set(ByVal value As Boolean)
            RegistryTweakBase._baseKey = Registry.CurrentUser
            RegistryTweakBase.RegistryFlagHelper.SetFlag(StringLookup.a("", 8), StringLookup.a("", 8), value)

        End Set
    End Property


#End Region

End Class
