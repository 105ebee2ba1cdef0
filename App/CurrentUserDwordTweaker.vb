' Maps one DWORD under HKEY_CURRENT_USER to an on/off IBooleanTweaker, where 4 means on and 0
' means off. The getter and the setter use the same key and value strings, so reading reflects
' what was last written, and Description is Nothing.
Imports Interfaces
Imports Microsoft.Win32
Imports Localizator

Public Class CurrentUserDwordTweaker
    Implements IBooleanTweaker

    Public ReadOnly Property Name As String Implements IBooleanTweaker.Name
        Get
            Return SG.Tr(StringLookup.a("¶", 8), 2348)
        End Get
    End Property

    Public ReadOnly Property Description As String Implements IBooleanTweaker.Description
        Get
            Return Nothing
        End Get
    End Property

    Public Property IsEnabled As Boolean Implements IBooleanTweaker.Value
        Get
            ' The last argument, 0, is handed to the helper as the default, and 0 falls into the
            ' off case below.
            Dim v = Convert.ToInt32(SystemTweakHelper.GetRegistryValueOrDefault(Registry.CurrentUser, StringLookup.a("¬", 3), StringLookup.a("¤", 4), 0))

            Select Case v
                Case 4
                    Return True
                Case 0
                    Return False
                ' Any other stored number, such as 1 or 2, also reports False, so only exactly 4
                ' reports True.
                Case Else
                    Return Not True


            End Select
        End Get
        Set(value As Boolean)
            If value = True Then
                ' Enabling writes 4 and disabling writes 0 as DWORDs, which are the two numbers
                ' the getter recognizes.
                SystemTweakHelper.SetRegistryValue(Registry.CurrentUser, StringLookup.a("¬", 3), StringLookup.a("¤", 4), 4, RegistryValueKind.DWord)
            Else
                SystemTweakHelper.SetRegistryValue(Registry.CurrentUser, StringLookup.a("¬", 3), StringLookup.a("¤", 4), 0, RegistryValueKind.DWord)

            End If


        End Set
    End Property

End Class
