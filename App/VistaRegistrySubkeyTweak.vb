' Controls one HKEY_LOCAL_MACHINE value directly through RegistryKey, outside RegistryTweakBase,
' and is marked VistaOnly. Enabled compares a value's text with a StringLookup.a string, and a set
' stores the Boolean as an integer. The title and description use SG.Tr numbers 2418 and 2419.
Imports Microsoft.Win32
Imports Interfaces
Imports Localizator

<VistaOnly()> Public Class VistaRegistrySubkeyTweak
    Implements IBooleanTweaker
#Region "description"

    Public ReadOnly Property Title As String Implements IBooleanTweaker.Name
        Get
            Return SG.Tr(StringLookup.a("", 8), 2418, New Object() {})
        End Get
    End Property
    Public ReadOnly Property Description As String Implements IBooleanTweaker.Description
        Get
            Return SG.Tr(StringLookup.a("", 5), 2419, New Object() {})
        End Get
    End Property
#End Region

#Region "Tweak"

    Public Property Enabled As Boolean Implements IBooleanTweaker.Value
        Get
            Using _reg As RegistryKey = Registry.LocalMachine.CreateSubKey(StringLookup.a("", 8))
                ' GetValue returns its second argument when the value is missing. ToString then
                ' gives text for an exact, case-sensitive String.Equals comparison.
                Return String.Equals(_reg.GetValue(StringLookup.a("", 6), StringLookup.a("", 5)).ToString, StringLookup.a("", 4))
            End Using
        End Get
        Set(ByVal value As Boolean)

            Using _reg As RegistryKey = Registry.LocalMachine.CreateSubKey(StringLookup.a("", 4))
                ' Convert.ToInt32 gives 1 for True and 0 for False. Passing an Int32 to SetValue
                ' stores a DWORD rather than text.
                _reg.SetValue(StringLookup.a("", 1), Convert.ToInt32(value))
            End Using

        End Set
    End Property

#End Region

End Class
