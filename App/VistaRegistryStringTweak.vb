' Reads and writes one HKEY_LOCAL_MACHINE value directly through RegistryKey, without
' RegistryTweakBase, and is marked VistaOnly. The value is stored as the string "1" or "0" and is
' read back by converting it to an integer and then to a Boolean. The title uses SG.Tr number
' 2420.
Imports Microsoft.Win32
Imports Interfaces
Imports Localizator

<VistaOnly()> Public Class VistaRegistryStringTweak
    Implements IBooleanTweaker

#Region "description"

    Public ReadOnly Property Title As String Implements IBooleanTweaker.Name
        Get
            Return SG.Tr(StringLookup.a("", 8), 2420, New Object() {})
        End Get
    End Property
    Public ReadOnly Property Description As String Implements IBooleanTweaker.Description
        Get
            Return Nothing
        End Get
    End Property

#End Region

#Region "Tweak"
    Public Property Enabled As Boolean Implements IBooleanTweaker.Value
        Get
            ' CreateSubKey opens the subkey or creates it when absent, so even a read can create a
            ' key. Using closes the handle afterwards.
            Using _regkey As RegistryKey = Registry.LocalMachine.CreateSubKey(StringLookup.a("", 4))
                Dim regValue As Object = _regkey.GetValue(StringLookup.a("", 3))
                ' A missing value gives Nothing, which Convert.ToInt32 turns into 0, and so False.
                ' A stored "1" parses to 1 and gives True, while non-numeric text throws a
                ' FormatException.
                Return Convert.ToBoolean(Convert.ToInt32(regValue))
            End Using
        End Get
        Set(ByVal value As Boolean)
            Using _reg As RegistryKey = Registry.LocalMachine.CreateSubKey(StringLookup.a("", 6))
                _reg.SetValue(StringLookup.a("", 4), Convert.ToInt32(value).ToString)
            End Using
        End Set
    End Property

#End Region

End Class
