' Five classes each expose one on/off setting stored as a DWORD under HKEY_CURRENT_USER through
' the IBooleanTweaker interface, so callers can treat them alike. Name is localized by
' Localizator.SG.Tr from a StringLookup.a string and a numeric id, and Description is always
' Nothing. Reading Value asks SystemTweakHelper.IsRegistryValueMatch about the number 0. Writing
' it stores 1 or 0 through SystemTweakHelper.SetRegistryValue. No instance holds state, so every
' read and write goes straight to the registry and the order of calls does not matter.
Imports Microsoft.Win32

''' <summary>
''' Key and value names come from StringLookup.a by index, and each call passes its own indices, so
''' editing one call leaves the others unchanged.
''' </summary>
Public Class UserRegistryFlagTweak2
    Implements Interfaces.IBooleanTweaker

    Public ReadOnly Property Label As String Implements Interfaces.IBooleanTweaker.Name
        Get
            ' The lookup string and the id 2353 are both handed to Tr, which builds the displayed
            ' name from them.
            Return Localizator.SG.Tr(StringLookup.a("", 1), 2353)
        End Get
    End Property
    Public ReadOnly Property HelpLink As String Implements Interfaces.IBooleanTweaker.Description
        Get
            ' Nothing means no description; callers reading Description must allow for a null
            ' string.
            Return Nothing
        End Get
    End Property

    Public Property Enabled As Boolean Implements Interfaces.IBooleanTweaker.Value
        Get
            ' The result is whatever the helper reports for comparing the stored value with 0,
            ' with True as its last argument; the property keeps no cached copy.
            Return SystemTweakHelper.IsRegistryValueMatch(Registry.CurrentUser, StringLookup.a("", 1), StringLookup.a("", 1), 0, True)
        End Get
        Set(value As Boolean)
            ' True writes 1 and False writes 0, both as RegistryValueKind.DWord, so the stored
            ' value is always a 32-bit integer.
            If value Then
                SystemTweakHelper.SetRegistryValue(Registry.CurrentUser, StringLookup.a("", 3), StringLookup.a("", 0), 1, RegistryValueKind.DWord)
            Else
                SystemTweakHelper.SetRegistryValue(Registry.CurrentUser, StringLookup.a("", 1), StringLookup.a("", 0), 0, RegistryValueKind.DWord)
            End If
        End Set
    End Property
End Class

Public Class UserDwordSettingTweak
    Implements Interfaces.IBooleanTweaker

    Public ReadOnly Property Label As String Implements Interfaces.IBooleanTweaker.Name
        Get
            ' Same pattern as the class above, but with lookup index 8 and text id 2355.
            Return Localizator.SG.Tr(StringLookup.a("", 8), 2355)
        End Get
    End Property
    Public ReadOnly Property HelpLink As String Implements Interfaces.IBooleanTweaker.Description
        Get
            Return Nothing
        End Get
    End Property

    Public Property Enabled As Boolean Implements Interfaces.IBooleanTweaker.Value
        Get
            ' Each Get call reads the registry again, so changes made outside this class show up
            ' on the next read.
            Return SystemTweakHelper.IsRegistryValueMatch(Registry.CurrentUser, StringLookup.a("", 3), StringLookup.a("", 0), 0, True)
        End Get
        Set(value As Boolean)
            If value Then
                ' Writing goes to the current user's hive only, so no other user's settings
                ' change.
                SystemTweakHelper.SetRegistryValue(Registry.CurrentUser, StringLookup.a("", 8), StringLookup.a("", 3), 1, RegistryValueKind.DWord)
            Else
                SystemTweakHelper.SetRegistryValue(Registry.CurrentUser, StringLookup.a("", 6), StringLookup.a("", 2), 0, RegistryValueKind.DWord)
            End If
        End Set
    End Property
End Class

Public Class UserRegistrySwitchTweak2
    Implements Interfaces.IBooleanTweaker

    Public ReadOnly Property Label As String Implements Interfaces.IBooleanTweaker.Name
        Get
            ' Label lookup uses index 6 and text id 2356.
            Return Localizator.SG.Tr(StringLookup.a("", 6), 2356)
        End Get
    End Property
    Public ReadOnly Property HelpLink As String Implements Interfaces.IBooleanTweaker.Description
        Get
            Return Nothing
        End Get
    End Property

    Public Property Enabled As Boolean Implements Interfaces.IBooleanTweaker.Value
        Get
            ' Compared against 0 exactly like the other classes; only the lookup indices differ.
            Return SystemTweakHelper.IsRegistryValueMatch(Registry.CurrentUser, StringLookup.a("", 1), StringLookup.a("", 5), 0, True)
        End Get
        Set(value As Boolean)
            If value Then
                SystemTweakHelper.SetRegistryValue(Registry.CurrentUser, StringLookup.a("", 7), StringLookup.a("", 6), 1, RegistryValueKind.DWord)
            Else
                SystemTweakHelper.SetRegistryValue(Registry.CurrentUser, StringLookup.a("", 7), StringLookup.a("", 4), 0, RegistryValueKind.DWord)
            End If
        End Set
    End Property
End Class

Public Class UserFeatureToggleTweak
    Implements Interfaces.IBooleanTweaker

    Public ReadOnly Property Label As String Implements Interfaces.IBooleanTweaker.Name
        Get
            ' Label lookup uses index 5 and text id 2360.
            Return Localizator.SG.Tr(StringLookup.a("", 5), 2360)
        End Get
    End Property
    Public ReadOnly Property HelpLink As String Implements Interfaces.IBooleanTweaker.Description
        Get
            Return Nothing
        End Get
    End Property

    Public Property Enabled As Boolean Implements Interfaces.IBooleanTweaker.Value
        Get
            Return SystemTweakHelper.IsRegistryValueMatch(Registry.CurrentUser, StringLookup.a("", 0), StringLookup.a("", 0), 0, True)
        End Get
        Set(value As Boolean)
            If value Then
                ' Here the key and the value name are taken from the same lookup index, 2 in this
                ' branch and 8 in the other.
                SystemTweakHelper.SetRegistryValue(Registry.CurrentUser, StringLookup.a("", 2), StringLookup.a("", 2), 1, RegistryValueKind.DWord)
            Else
                SystemTweakHelper.SetRegistryValue(Registry.CurrentUser, StringLookup.a("", 8), StringLookup.a("", 8), 0, RegistryValueKind.DWord)
            End If
        End Set
    End Property
End Class

Public Class UserPreferenceToggleTweak
    Implements Interfaces.IBooleanTweaker

    Public ReadOnly Property Label As String Implements Interfaces.IBooleanTweaker.Name
        Get
            ' Label lookup uses index 4 and text id 2361.
            Return Localizator.SG.Tr(StringLookup.a("", 4), 2361)
        End Get
    End Property
    Public ReadOnly Property HelpLink As String Implements Interfaces.IBooleanTweaker.Description
        Get
            Return Nothing
        End Get
    End Property

    Public Property Enabled As Boolean Implements Interfaces.IBooleanTweaker.Value
        Get
            Return SystemTweakHelper.IsRegistryValueMatch(Registry.CurrentUser, StringLookup.a("", 1), StringLookup.a("", 7), 0, True)
        End Get
        Set(value As Boolean)
            If value Then
                SystemTweakHelper.SetRegistryValue(Registry.CurrentUser, StringLookup.a("", 3), StringLookup.a("", 4), 1, RegistryValueKind.DWord)
            Else
                ' Setting False stores 0 as a DWORD, mirroring the 1 stored when True.
                SystemTweakHelper.SetRegistryValue(Registry.CurrentUser, StringLookup.a("", 2), StringLookup.a("", 6), 0, RegistryValueKind.DWord)
            End If
        End Set
    End Property
End Class
