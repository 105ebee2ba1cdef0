' Backs an on/off IBooleanTweaker with one DWORD under HKEY_CURRENT_USER. Enabling writes 1 and
' disabling writes 0, and the getter checks the same value through
' SystemTweakHelper.IsRegistryValueMatch. Description is Nothing.
Imports Localizator
Imports Interfaces
Imports Microsoft.Win32

Public Class CurrentUserToggleTweaker
    Implements IBooleanTweaker

    Public ReadOnly Property Name As String Implements IBooleanTweaker.Name
        Get
            Return SG.Tr(StringLookup.a("²", 3), 2351)
        End Get
    End Property

    Public ReadOnly Property Description As String Implements IBooleanTweaker.Description
        Get
            Return Nothing
        End Get
    End Property

    Public Property IsEnabled As Boolean Implements IBooleanTweaker.Value
        Get
            ' The comparison value 0 and the flag True are interpreted inside
            ' IsRegistryValueMatch, and the setter below keeps using the same key and value
            ' strings as this getter.
            Return SystemTweakHelper.IsRegistryValueMatch(Registry.CurrentUser, StringLookup.a("¬", 1), StringLookup.a("µ", 7), 0, True)
        End Get
        Set(value As Boolean)

            If value = True Then
                SystemTweakHelper.SetRegistryValue(Registry.CurrentUser, StringLookup.a("¬", 1), StringLookup.a("µ", 7), 1, RegistryValueKind.DWord)
            Else
                SystemTweakHelper.SetRegistryValue(Registry.CurrentUser, StringLookup.a("¬", 1), StringLookup.a("µ", 7), 0, RegistryValueKind.DWord)

            End If


        End Set
    End Property

End Class
