Imports Microsoft.Win32

''' <summary>
''' Boolean tweak over the DWORD ShowRunAsDifferentUserInStart under HKEY_LOCAL_MACHINE, encoded as
''' 4 for on and 2 for off rather than 1 and 0.
''' </summary>
Public Class LocalMachineStateTweak
    Implements Interfaces.IBooleanTweaker

    Public ReadOnly Property Title As String Implements Interfaces.IBooleanTweaker.Name
        Get
            Return Localizator.SG.Tr("Display trace route", 2331)
        End Get
    End Property


    Public ReadOnly Property Description As String Implements Interfaces.IBooleanTweaker.Description
        Get
            Return Localizator.SG.Tr("", 2332)
        End Get
    End Property

    Public Property Enabled As Boolean Implements Interfaces.IBooleanTweaker.Value

        Set(ByVal value As Boolean)
            If value = True Then
                ' Writes under LocalMachine, so the outcome depends on whether the process has
                ' rights to that hive.
                SystemTweakHelper.SetRegistryValue(Registry.LocalMachine, "Software\Microsoft\Windows\CurrentVersion\Explorer\Advanced", "ShowRunAsDifferentUserInStart", 4, RegistryValueKind.DWord)
            Else
                SystemTweakHelper.SetRegistryValue(Registry.LocalMachine, "Software\Microsoft\Windows\CurrentVersion\Explorer\Advanced", "ShowRunAsDifferentUserInStart", 2, RegistryValueKind.DWord)
            End If
        End Set

        Get
            ' Falls back to 0 when the value is missing, and 0 is neither of the two codes written
            ' above.
            Dim dat As Integer = Convert.ToInt32(SystemTweakHelper.GetRegistryValueOrDefault(Registry.LocalMachine, "Software\Microsoft\Windows\CurrentVersion\Explorer\Advanced", "ShowRunAsDifferentUserInStart", 0))

            ' Only 4 reads as on. A stored 2, the 0 fallback and any other number all end in
            ' False, through either the 2 check or the final line.
            If dat = 4 Then Return True
            If dat = 2 Then Return False

            Return False
        End Get
    End Property

End Class
