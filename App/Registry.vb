Imports Microsoft.Win32

''' <summary>
''' Boolean tweak over a current-user DWORD written as 1 for on and 0 for off. Its label is built
''' from StringLookup index 2 and id 2352.
''' </summary>
Public Class PrimaryUserRegistryTweak
    Implements Interfaces.IBooleanTweaker

    Public ReadOnly Property Label As String Implements Interfaces.IBooleanTweaker.Name
        Get
            Return Localizator.SG.Tr(StringLookup.a("", 2), 2352)
        End Get
    End Property
    Public ReadOnly Property HelpLink As String Implements Interfaces.IBooleanTweaker.Description
        Get
            ' Nothing, not text, so a caller that shows the description must allow for a null
            ' string. Every class in this file does the same.
            Return Nothing
        End Get
    End Property

    Public Property Enabled As Boolean Implements Interfaces.IBooleanTweaker.Value
        Get
            ' State comes from IsRegistryValueMatch with 0 and True, the same pattern
            ' CurrentUserDwordTweak uses.
            Return SystemTweakHelper.IsRegistryValueMatch(Registry.CurrentUser, StringLookup.a("", 0), StringLookup.a("", 2), 0, True)
        End Get
        Set(value As Boolean)
            ' On and off address the key and the value through different lookup pairs: 1 and 6 for
            ' on, 7 and 3 for off.
            If value Then
                SystemTweakHelper.SetRegistryValue(Registry.CurrentUser, StringLookup.a("", 1), StringLookup.a("", 6), 1, RegistryValueKind.DWord)
            Else
                SystemTweakHelper.SetRegistryValue(Registry.CurrentUser, StringLookup.a("", 7), StringLookup.a("", 3), 0, RegistryValueKind.DWord)
            End If
        End Set
    End Property
End Class

''' <summary>
''' Boolean tweak that changes a current-user DWORD and a local-machine value together, so one
''' switch affects both hives.
''' </summary>
Public Class UserAndMachineRegistryTweak
    Implements Interfaces.IBooleanTweaker

    Public ReadOnly Property Label As String Implements Interfaces.IBooleanTweaker.Name
        Get
            Return Localizator.SG.Tr(StringLookup.a("", 0), 1803)
        End Get
    End Property
    Public ReadOnly Property HelpLink As String Implements Interfaces.IBooleanTweaker.Description
        Get
            Return Nothing
        End Get
    End Property

    Public Property Enabled As Boolean Implements Interfaces.IBooleanTweaker.Value
        Get
            ' Reads only the current-user side. The LocalMachine value is not consulted, so the
            ' reported state can follow the user value while the machine value differs.
            Return SystemTweakHelper.IsRegistryValueMatch(Registry.CurrentUser, StringLookup.a("", 0), StringLookup.a("", 6), 0, True)
        End Get
        Set(value As Boolean)
            If value Then
                ' On writes DWORD 1 for the user first, then deletes the machine value. Nothing
                ' rolls back the user write if the machine step does not take effect.
                SystemTweakHelper.SetRegistryValue(Registry.CurrentUser, StringLookup.a("", 0), StringLookup.a("", 1), 1, RegistryValueKind.DWord)
                SystemTweakHelper.DeleteRegistryValue(Registry.LocalMachine, StringLookup.a("", 6), StringLookup.a("", 5))
            Else
                ' Off writes DWORD 0 for the user and a REG_EXPAND_SZ machine value. Any
                ' environment-variable references in that value stay unexpanded in storage.
                SystemTweakHelper.SetRegistryValue(Registry.CurrentUser, StringLookup.a("", 7), StringLookup.a("", 5), 0, RegistryValueKind.DWord)
                SystemTweakHelper.SetRegistryValue(Registry.LocalMachine, StringLookup.a("", 1), StringLookup.a("", 2), StringLookup.a("", 6), RegistryValueKind.ExpandString)
            End If
        End Set
    End Property
End Class

''' <summary>
''' Boolean tweak over a current-user DWORD, 1 for on and 0 for off, with its label from lookup
''' index 3 and id 2354.
''' </summary>
Public Class UserRegistryValueTweak
    Implements Interfaces.IBooleanTweaker

    Public ReadOnly Property Label As String Implements Interfaces.IBooleanTweaker.Name
        Get
            Return Localizator.SG.Tr(StringLookup.a("", 3), 2354)
        End Get
    End Property
    Public ReadOnly Property HelpLink As String Implements Interfaces.IBooleanTweaker.Description
        Get
            Return Nothing
        End Get
    End Property

    Public Property Enabled As Boolean Implements Interfaces.IBooleanTweaker.Value
        Get
            ' The state check reads key lookup 4, value lookup 1, through IsRegistryValueMatch
            ' with 0 and True.
            Return SystemTweakHelper.IsRegistryValueMatch(Registry.CurrentUser, StringLookup.a("", 4), StringLookup.a("", 1), 0, True)
        End Get
        Set(value As Boolean)
            If value Then
                SystemTweakHelper.SetRegistryValue(Registry.CurrentUser, StringLookup.a("", 6), StringLookup.a("", 6), 1, RegistryValueKind.DWord)
            Else
                SystemTweakHelper.SetRegistryValue(Registry.CurrentUser, StringLookup.a("", 2), StringLookup.a("", 5), 0, RegistryValueKind.DWord)
            End If
        End Set
    End Property
End Class

''' <summary>
''' Same shape as UserRegistryValueTweak: a current-user DWORD that is 1 for on and 0 for off.
''' </summary>
Public Class UserPolicyToggleTweak
    Implements Interfaces.IBooleanTweaker

    Public ReadOnly Property Label As String Implements Interfaces.IBooleanTweaker.Name
        Get
            Return Localizator.SG.Tr(StringLookup.a("", 5), 2357)
        End Get
    End Property
    Public ReadOnly Property HelpLink As String Implements Interfaces.IBooleanTweaker.Description
        Get
            Return Nothing
        End Get
    End Property

    Public Property Enabled As Boolean Implements Interfaces.IBooleanTweaker.Value
        Get
            Return SystemTweakHelper.IsRegistryValueMatch(Registry.CurrentUser, StringLookup.a("", 2), StringLookup.a("", 1), 0, True)
        End Get
        Set(value As Boolean)
            ' On writes key lookup 0, value lookup 5. Off writes key lookup 4, value lookup 8. The
            ' getter reads key lookup 2, value lookup 1.
            If value Then
                SystemTweakHelper.SetRegistryValue(Registry.CurrentUser, StringLookup.a("", 0), StringLookup.a("", 5), 1, RegistryValueKind.DWord)
            Else
                SystemTweakHelper.SetRegistryValue(Registry.CurrentUser, StringLookup.a("", 4), StringLookup.a("", 8), 0, RegistryValueKind.DWord)
            End If
        End Set
    End Property
End Class

''' <summary>
''' Current-user DWORD toggle with the same encoding of 1 for on and 0 for off. Its label shares
''' lookup index 5 with UserPolicyToggleTweak and differs only in id 2358.
''' </summary>
Public Class UserOptionToggleTweak
    Implements Interfaces.IBooleanTweaker

    Public ReadOnly Property Label As String Implements Interfaces.IBooleanTweaker.Name
        Get
            Return Localizator.SG.Tr(StringLookup.a("", 5), 2358)
        End Get
    End Property
    Public ReadOnly Property HelpLink As String Implements Interfaces.IBooleanTweaker.Description
        Get
            Return Nothing
        End Get
    End Property

    Public Property Enabled As Boolean Implements Interfaces.IBooleanTweaker.Value
        Get
            ' Reads key lookup 4, value lookup 3, passing 0 and True to IsRegistryValueMatch.
            Return SystemTweakHelper.IsRegistryValueMatch(Registry.CurrentUser, StringLookup.a("", 4), StringLookup.a("", 3), 0, True)
        End Get
        Set(value As Boolean)
            If value Then
                SystemTweakHelper.SetRegistryValue(Registry.CurrentUser, StringLookup.a("", 0), StringLookup.a("", 8), 1, RegistryValueKind.DWord)
            Else
                SystemTweakHelper.SetRegistryValue(Registry.CurrentUser, StringLookup.a("", 8), StringLookup.a("", 4), 0, RegistryValueKind.DWord)
            End If
        End Set
    End Property
End Class

''' <summary>
''' HKEY_LOCAL_MACHINE DWORD toggle with the encoding inverted: switching on writes 0 and switching
''' off writes 1.
''' </summary>
Public Class MachineRegistryToggleTweak
    Implements Interfaces.IBooleanTweaker

    Public ReadOnly Property Label As String Implements Interfaces.IBooleanTweaker.Name
        Get
            Return Localizator.SG.Tr(StringLookup.a("", 7), 2359)
        End Get
    End Property
    Public ReadOnly Property HelpLink As String Implements Interfaces.IBooleanTweaker.Description
        Get
            Return Nothing
        End Get
    End Property

    Public Property Enabled As Boolean Implements Interfaces.IBooleanTweaker.Value
        Get
            ' Unlike the current-user toggles, the match passes 1 and False instead of 0 and True,
            ' in step with the inverted data written below.
            Return SystemTweakHelper.IsRegistryValueMatch(Registry.LocalMachine, StringLookup.a("", 8), StringLookup.a("", 3), 1, False)
        End Get
        Set(value As Boolean)
            ' Both branches write under LocalMachine, so they depend on the process having rights
            ' to that hive.
            If value Then
                SystemTweakHelper.SetRegistryValue(Registry.LocalMachine, StringLookup.a("", 3), StringLookup.a("", 1), 0, RegistryValueKind.DWord)
            Else
                SystemTweakHelper.SetRegistryValue(Registry.LocalMachine, StringLookup.a("", 4), StringLookup.a("", 2), 1, RegistryValueKind.DWord)
            End If
        End Set
    End Property
End Class
