' Exposes a local-machine registry value stored as text as an integer for an IIntervalSelecter,
' bounded to 2000–20000 in steps of 2000. The getter parses the text from
' RegistryTextHelper.GetTextValue, and the setter stores the decimal string through SetTextValue.
' The title uses SG.Tr number 2399, and there is no description.
Imports Microsoft.Win32
Imports Interfaces
Imports Localizator

Public Class LocalMachineIntervalTweak
    Inherits RegistryTweakBase
    Implements IIntervalSelecter

#Region "description"
    Public ReadOnly Property Title As String Implements IIntervalSelecter.Name
        Get
            Return SG.Tr(StringLookup.a("", 0), 2399, New Object() {})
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
            RegistryTweakBase._baseKey = Registry.LocalMachine
            ' No default applies here. Empty or non-numeric text makes Convert.ToInt32 throw a
            ' FormatException, unlike the current-user interval tweak, which returns 5000 for an
            ' empty string.
            Return Convert.ToInt32(RegistryTweakBase.RegistryTextHelper.GetTextValue(StringLookup.a("", 0), StringLookup.a("", 1)))
        End Get
        Set(ByVal _value As Integer)
            RegistryTweakBase._baseKey = Registry.LocalMachine
            RegistryTweakBase.RegistryTextHelper.SetTextValue(StringLookup.a("", 2), StringLookup.a("", 2), _value.ToString)

        End Set
    End Property

#End Region

#Region "data_form"

    Public ReadOnly Property MaximumInterval As Integer Implements IIntervalSelecter.MaxVal
        Get
            Return 20000
        End Get
    End Property
    Public ReadOnly Property MinimumInterval As Integer Implements IIntervalSelecter.MinVal
        Get
            Return 2000
        End Get
    End Property
    ''' <summary>
    ''' With MinVal 2000, MaxVal 20000 and Step 2000, the choices are 2000, 4000, …, 20000, ten
    ''' values in all.
    ''' </summary>
    Public ReadOnly Property IntervalStep As Integer Implements IIntervalSelecter.Step
        Get
            Return 2000
        End Get
    End Property

#End Region

End Class
