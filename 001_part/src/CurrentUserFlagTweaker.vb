Imports Localizator
Imports Interfaces
Imports Microsoft.Win32

Public Class CurrentUserFlagTweaker
    Implements IBooleanTweaker

    Public ReadOnly Property Name As String Implements ITweaker.DisplayName
        Get
            Return SG.Tr(StringLookup.a("µ", 6), 2349)
        End Get
    End Property

    Public ReadOnly Property Description As String Implements ITweaker.Details
        Get
            Return Nothing
        End Get
    End Property

    Public Property IsEnabled As Boolean Implements IBooleanTweaker.Value
        Get
            Return SystemTweakHelper.IsRegistryValueMatch(Registry.CurrentUser, StringLookup.a("¤", 0), StringLookup.a("ª", 2), 0, True)
        End Get
        Set(value As Boolean)

            If value = True Then
                SystemTweakHelper.SetRegistryValue(Registry.CurrentUser, StringLookup.a("°", 5), StringLookup.a("£", 4), 1, RegistryValueKind.DWord)
            Else
                SystemTweakHelper.SetRegistryValue(Registry.CurrentUser, StringLookup.a("¤", 0), StringLookup.a("«", 1), 0, RegistryValueKind.DWord)

            End If


        End Set
    End Property

End Class
