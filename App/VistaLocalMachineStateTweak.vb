Imports Microsoft.Win32

''' <summary>
''' Turns the ConsentPromptBehaviorAdmin value under the machine-wide Policies\System key on and
''' off: enabling writes 4 as a DWord and disabling writes 2. Reading maps the value back, so only a
''' stored 4 counts as enabled.
''' </summary>
<Interfaces.VistaOnlyAttribute()>
Public Class VistaLocalMachineStateTweak
    Implements Interfaces.IBooleanTweaker

    Public ReadOnly Property Title As String Implements Interfaces.IBooleanTweaker.Name
        Get
            Return Localizator.SG.Tr(Localizator.SG.Tr("0307", 2333), 2333)
        End Get
    End Property

    Public ReadOnly Property Description As String Implements Interfaces.IBooleanTweaker.Description
        Get
            Return Localizator.SG.Tr(Localizator.SG.Tr("0307", 2333), 2333)
        End Get
    End Property

    Public Property Enabled As Boolean Implements Interfaces.IBooleanTweaker.Value

        Set(ByVal value As Boolean)
            ' SetRegistryValue swallows registry errors, so a failed write to the machine key
            ' raises nothing and the getter keeps reporting the old state.
            If value Then
                SystemTweakHelper.SetRegistryValue(Registry.LocalMachine, "Software\Microsoft\Windows\CurrentVersion\Policies\System", "ConsentPromptBehaviorAdmin", 4, RegistryValueKind.DWord)
            Else
                SystemTweakHelper.SetRegistryValue(Registry.LocalMachine, "Software\Microsoft\Windows\CurrentVersion\Policies\System", "ConsentPromptBehaviorAdmin", 2, RegistryValueKind.DWord)
            End If
        End Set

        Get
            ' A missing key or value yields the default 0, which reads as disabled, like every
            ' value other than 4.
            Dim dat As Integer = Convert.ToInt32(SystemTweakHelper.GetRegistryValueOrDefault(Microsoft.Win32.Registry.LocalMachine, "Software\Microsoft\Windows\CurrentVersion\Policies\System", "ConsentPromptBehaviorAdmin", 0))

            If dat = 4 Then Return True
            If dat = 2 Then Return False

            Return False
        End Get
    End Property
End Class
