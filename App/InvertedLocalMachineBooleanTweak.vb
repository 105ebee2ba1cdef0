' Shows a local-machine integer registry value as an on/off IBooleanTweaker with inverted sense,
' so a stored zero reads as enabled. Values pass through RegistryIntHelper.GetIntValue and
' SetIntValue after _baseKey is pointed at Registry.LocalMachine. The title uses SG.Tr number
' 2400.
Imports Microsoft.Win32
Imports Interfaces
Imports Localizator

Public Class InvertedLocalMachineBooleanTweak
    Inherits RegistryTweakBase
    Implements IBooleanTweaker

#Region "description"
    Public ReadOnly Property Title As String Implements IBooleanTweaker.Name
        Get
            Return SG.Tr(StringLookup.a("", 4), 2400, New Object() {})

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
            RegistryTweakBase._baseKey = Registry.LocalMachine
            Dim tmp As Integer = RegistryTweakBase.RegistryIntHelper.GetIntValue(StringLookup.a("", 4), StringLookup.a("", 5))
            ' Convert.ToBoolean maps 0 to False and any nonzero value to True, so after the Not a
            ' stored 0 gives True and a stored 1 gives False.
            Return Not Convert.ToBoolean(tmp)

        End Get
        Set(ByVal value As Boolean)
            Dim tmp As Boolean = Not value
            ' Convert.ToInt32 turns True into 1, not the -1 that CInt gives, so enabling writes 0
            ' and disabling writes 1.
            Dim tmp2 As Integer = Convert.ToInt32(tmp)
            RegistryTweakBase._baseKey = Registry.LocalMachine
            RegistryTweakBase.RegistryIntHelper.SetIntValue(StringLookup.a("", 6), StringLookup.a("", 8), tmp2)
        End Set
    End Property

#End Region

End Class
