Imports Microsoft.Win32

''' <summary>
''' Interval selector over WaitToKillAppTimeout under the current user's Control Panel\Desktop key.
''' The value is written as a registry string and parsed back as an integer.
''' </summary>
Public Class CurrentUserDelaySelector
    Implements Interfaces.IIntervalSelecter


    Public ReadOnly Property Title As String Implements Interfaces.IIntervalSelecter.Name
        Get
            Return Localizator.SG.Tr("0331", 2327)
        End Get
    End Property

    Public ReadOnly Property Description As String Implements Interfaces.IIntervalSelecter.Description
        Get
            Return Localizator.SG.Tr("0332", 2328)
        End Get
    End Property

    Public Property Value As Integer Implements Interfaces.IIntervalSelecter.Value

        Set(ByVal value As Integer)
            ' The value is stored with RegistryValueKind.String, which is why the getter below has
            ' to parse it with Convert.ToInt32.
            SystemTweakHelper.SetRegistryValue(Registry.CurrentUser, "Control Panel\Desktop", "WaitToKillAppTimeout", value, RegistryValueKind.String)
        End Set
        Get
            ' 5000 is passed as the fallback for a missing value. A stored string that is not a
            ' number makes Convert.ToInt32 throw FormatException.
            Return Convert.ToInt32(SystemTweakHelper.GetRegistryValueOrDefault(Registry.CurrentUser, "Control Panel\Desktop", "WaitToKillAppTimeout", 5000))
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
    ''' With minimum 2000, maximum 20000 and step 2000 there are ten positions: 2000, 4000, ...
    ''' 20000. The 5000 fallback falls between two of them.
    ''' </summary>
    Public ReadOnly Property [Step] As Integer Implements Interfaces.IIntervalSelecter.Step
        Get
            Return 2000
        End Get
    End Property
End Class
