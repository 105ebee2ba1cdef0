' Presents a current-user registry string setting as an on/off IBooleanTweaker. Enabled is true
' when RegistryStringHelper.IsStringValueEqual reports a match, and a set hands the Boolean, with
' three StringLookup.a strings, to RegistryStringHelper.SetStringValue. The title uses SG.Tr
' number 2411.
Imports Microsoft.Win32
Imports Interfaces
Imports Localizator

Public Class CurrentUserFlagTweak2
    Inherits RegistryTweakBase
    Implements IBooleanTweaker

#Region "description"
    Public ReadOnly Property Title As String Implements IBooleanTweaker.Name
        Get
            Return SG.Tr(StringLookup.a("", 7), 2411, New Object() {})
        End Get
    End Property
    Public ReadOnly Property Description As String Implements IBooleanTweaker.Description
        Get
            ' Returns Nothing, so this tweak supplies no description string.
            Return Nothing
        End Get
    End Property
#End Region

#Region "Tweak"

    Public Property Enabled As Boolean Implements IBooleanTweaker.Value
        Get
            RegistryTweakBase._baseKey = Registry.CurrentUser
            Return RegistryTweakBase.RegistryStringHelper.IsStringValueEqual(StringLookup.a("", 7), StringLookup.a("", 8), StringLookup.a("", 5))

        End Get
        Set(ByVal value As Boolean)
            ' The hive is assigned again here, so a set works without the getter having run first.
            RegistryTweakBase._baseKey = Registry.CurrentUser
            RegistryTweakBase.RegistryStringHelper.SetStringValue(StringLookup.a("", 1), StringLookup.a("", 1), StringLookup.a("", 7), value)
        End Set
    End Property
#End Region

End Class
