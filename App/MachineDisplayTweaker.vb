' Maps one DWORD under HKEY_LOCAL_MACHINE to an on/off IBooleanTweaker, where 4 means on and 2
' means off. The getter and setter use the same key and value strings, and writing under
' HKEY_LOCAL_MACHINE normally needs administrator rights.
Imports Microsoft.Win32
Imports Localizator
Imports Interfaces

Public Class MachineDisplayTweaker
    Implements IBooleanTweaker

    Public ReadOnly Property Name As String Implements IBooleanTweaker.Name
        Get
            Return SG.Tr(StringLookup.a("¶", 4), 2344)
        End Get
    End Property

    Public ReadOnly Property Description As String Implements IBooleanTweaker.Description
        Get
            Return SG.Tr(StringLookup.a("±", 3), 2345)
        End Get
    End Property

    Public Property IsEnabled As Boolean Implements IBooleanTweaker.Value
        Get
            ' A default of 0 lands in Case Else, so an absent value reads as off. For example,
            ' stored 3 gives False and stored 4 gives True.
            Dim v = Convert.ToInt32(SystemTweakHelper.GetRegistryValueOrDefault(Registry.LocalMachine, StringLookup.a("£", 2), StringLookup.a("´", 3), 0))
            Select Case v
                Case 4
                    Return True
                Case 2
                    Return False
                Case Else
                    Return Not True
            End Select
        End Get
        Set(value As Boolean)
            If value = True Then
                SystemTweakHelper.SetRegistryValue(Registry.LocalMachine, StringLookup.a("£", 2), StringLookup.a("´", 3), 4, RegistryValueKind.DWord)
            Else
                ' Turning off writes 2, not 0, so a value that was never written and one that was
                ' switched off both read as False.
                SystemTweakHelper.SetRegistryValue(Registry.LocalMachine, StringLookup.a("£", 2), StringLookup.a("´", 3), 2, RegistryValueKind.DWord)
            End If
        End Set
    End Property

End Class
