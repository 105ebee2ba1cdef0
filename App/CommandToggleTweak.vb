''' <summary>
''' Boolean tweak whose setter runs hidden command "173" to switch on and "041" to switch off
''' through SystemTweakHelper.RunHiddenCommand. The getter reads no state, so the value shown never
''' reflects what was last applied.
''' </summary>
Public Class CommandToggleTweak
    Implements Interfaces.IBooleanTweaker
    Public ReadOnly Property Title As String Implements Interfaces.IBooleanTweaker.Name
        Get
            Return Localizator.SG.Tr("0058", 2323)
        End Get
    End Property
    Public ReadOnly Property Description As String Implements Interfaces.IBooleanTweaker.Description
        Get
            Return "Requires explorer's restart."
        End Get
    End Property
    Public Property Enabled As Boolean Implements Interfaces.IBooleanTweaker.Value

        Set(ByVal value As Boolean)
            If value = True Then
                SystemTweakHelper.RunHiddenCommand("173")
            Else
                SystemTweakHelper.RunHiddenCommand("041")
            End If
        End Set
        Get
            ' Always False, so a caller that reads the value back after setting True still sees
            ' False and may offer to enable the tweak again.
            Return False
        End Get
    End Property
End Class
