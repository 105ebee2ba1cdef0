' Presents one DWord flag under HKEY_LOCAL_MACHINE as an on/off tweak with a localized name and
' description. Enabled writes the flag and reads it back through SystemTweakHelper.
Imports Microsoft.Win32

Public Class LocalMachineFlagTweak2
    Implements Interfaces.IBooleanTweaker


    Public ReadOnly Property Title As String Implements Interfaces.IBooleanTweaker.Name
        Get
            Return Localizator.SG.Tr("", 2334)
        End Get
    End Property

    Public ReadOnly Property Description As String Implements Interfaces.IBooleanTweaker.Description
        Get
            Return Localizator.SG.Tr("", 2335)
        End Get
    End Property

    Public Property Enabled As Boolean Implements Interfaces.IBooleanTweaker.Value

        Set(ByVal value As Boolean)
            ' True is written as DWord 1 and False as DWord 0, so each set replaces the stored
            ' value.
            If value = True Then
                SystemTweakHelper.SetRegistryValue(Registry.LocalMachine, "", "", 1, RegistryValueKind.DWord)
            Else
                SystemTweakHelper.SetRegistryValue(Registry.LocalMachine, "", "", 0, RegistryValueKind.DWord)
            End If
        End Set

        Get
            ' Calls IsRegistryValueMatch with comparison value 0 and True as its last argument,
            ' rather than returning the stored number.
            Return SystemTweakHelper.IsRegistryValueMatch(Registry.LocalMachine, "", "", 0, True)
        End Get
    End Property

End Class
