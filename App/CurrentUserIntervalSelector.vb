''' <summary>
''' Interval selector for the current user's MouseHoverTime value under Control Panel\Mouse, stored
''' as a registry string, read back as an integer, and offered from 0 to 1000 in steps of 100.
''' </summary>
Public Class CurrentUserIntervalSelector
    Implements Interfaces.IIntervalSelecter

    Public ReadOnly Property Title As String Implements Interfaces.IIntervalSelecter.Name
        Get
            Return Localizator.SG.Tr("0330", 2326)
        End Get
    End Property

    Public ReadOnly Property Description As String Implements Interfaces.IIntervalSelecter.Description
        Get
            ' Returns Nothing rather than text, so a caller that shows the description must handle
            ' a null string.
            Return Nothing
        End Get
    End Property

    Public Property Value As Integer Implements Interfaces.IIntervalSelecter.Value

        Set(ByVal value As Integer)
            SystemTweakHelper.SetRegistryValue(Microsoft.Win32.Registry.CurrentUser, "Control Panel\Mouse", "MouseHoverTime", value, Microsoft.Win32.RegistryValueKind.String)
        End Set
        Get
            ' 400 is the fallback for a missing value. Convert.ToInt32 parses the stored string
            ' and throws FormatException if it is not a number.
            Return Convert.ToInt32(SystemTweakHelper.GetRegistryValueOrDefault(Microsoft.Win32.Registry.CurrentUser, "Control Panel\Mouse", "MouseHoverTime", 400))
        End Get
    End Property

    Public ReadOnly Property Maximum As Integer Implements Interfaces.IIntervalSelecter.MaxVal
        Get
            Return 1000
        End Get
    End Property

    Public ReadOnly Property Minimum As Integer Implements Interfaces.IIntervalSelecter.MinVal
        Get
            Return 0
        End Get
    End Property

    ''' <summary>
    ''' 0 to 1000 in steps of 100 gives eleven positions, and the 400 fallback lands on one of them.
    ''' </summary>
    Public ReadOnly Property [Step] As Integer Implements Interfaces.IIntervalSelecter.Step
        Get
            Return 100
        End Get
    End Property
End Class
