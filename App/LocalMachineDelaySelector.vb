' Exposes one delay value stored under HKEY_LOCAL_MACHINE as an interval setting. The name and
' description come from the localizer, Value reads and writes the value through SystemTweakHelper,
' and Minimum, Maximum and Step bound the choices offered.
Imports Microsoft.Win32

Public Class LocalMachineDelaySelector
    Implements Interfaces.IIntervalSelecter


    Public ReadOnly Property Title As String Implements Interfaces.IIntervalSelecter.Name
        Get
            Return Localizator.SG.Tr("", 2336)
        End Get
    End Property

    Public ReadOnly Property Description As String Implements Interfaces.IIntervalSelecter.Description
        Get
            Return Localizator.SG.Tr("", 2337)
        End Get
    End Property

    Public Property Value As Integer Implements Interfaces.IIntervalSelecter.Value

        Set(ByVal value As Integer)
            ' The value is stored as a string rather than a DWord, and is written as given, with
            ' no check against Minimum or Maximum.
            SystemTweakHelper.SetRegistryValue(Registry.LocalMachine, "", "", value, RegistryValueKind.String)
        End Set
        Get
            ' Falls back to 20000, the same as Maximum, and Convert.ToInt32 turns the stored value
            ' back into an integer.
            Return Convert.ToInt32(SystemTweakHelper.GetRegistryValueOrDefault(Registry.LocalMachine, "", "", 20000))
        End Get
    End Property

    Public ReadOnly Property Maximum As Integer Implements Interfaces.IIntervalSelecter.MaxVal
        Get
            Return 20000
        End Get
    End Property

    Public ReadOnly Property Minimum As Integer Implements Interfaces.IIntervalSelecter.MinVal
        Get
            Return 2000
        End Get
    End Property

    ''' <summary>
    ''' Ranging from 2000 to 20000 in steps of 2000 gives ten settings.
    ''' </summary>
    Public ReadOnly Property [Step] As Integer Implements Interfaces.IIntervalSelecter.Step
        Get
            Return 2000
        End Get
    End Property
End Class
