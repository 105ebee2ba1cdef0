' Exposes a current-user registry value stored as text as an integer for an IIntervalSelecter. The
' getter parses the text from RegistryTextHelper.GetTextValue, the setter writes the integer back
' as its decimal string, and the data_form properties give the selector its range of 1000 to 21000
' in steps of 2000.
Imports Microsoft.Win32
Imports Interfaces
Imports Localizator

Public Class CurrentUserIntervalTweak
    Inherits RegistryTweakBase
    Implements IIntervalSelecter

#Region "description"
    Public ReadOnly Property Title As String Implements IIntervalSelecter.Name
        Get
            Return SG.Tr(StringLookup.a("", 5), 2398, New Object() {})
        End Get
    End Property
    Public ReadOnly Property Description As String Implements IIntervalSelecter.Description
        Get
            Return Nothing
        End Get
    End Property

#End Region

#Region "Tweak"

    Public Property Interval As Integer Implements IIntervalSelecter.Value
        Get
            RegistryTweakBase._baseKey = Registry.CurrentUser
            Dim val As String = RegistryTweakBase.RegistryTextHelper.GetTextValue(StringLookup.a("", 1), StringLookup.a("", 1))
            ' Only an exactly empty string falls back to 5000, which lies on the selector grid
            ' (1000 + 2×2000). Any other non-numeric text makes Convert.ToInt32 throw a
            ' FormatException.
            If String.Equals(val, "") Then Return 5000
            Return Convert.ToInt32(val)
        End Get
        Set(ByVal _value As Integer)
            RegistryTweakBase._baseKey = Registry.CurrentUser
            RegistryTweakBase.RegistryTextHelper.SetTextValue(StringLookup.a("", 0), StringLookup.a("", 5), _value.ToString)

        End Set
    End Property

#End Region

#Region "data_form"
    Public ReadOnly Property MaximumInterval As Integer Implements IIntervalSelecter.MaxVal
        Get
            Return 21000
        End Get
    End Property

    Public ReadOnly Property MinimumInterval As Integer Implements IIntervalSelecter.MinVal
        Get
            Return 1000
        End Get
    End Property

    ''' <summary>
    ''' With MinVal 1000, MaxVal 21000 and Step 2000, the reachable values are 1000, 3000, …, 21000,
    ''' eleven in all.
    ''' </summary>
    Public ReadOnly Property IntervalStep As Integer Implements IIntervalSelecter.Step
        Get
            Return 2000
        End Get
    End Property
#End Region

End Class
