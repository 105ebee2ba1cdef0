Imports Microsoft.Win32

''' <summary>
''' Boolean tweak whose setter runs hidden command "180" for on and "038" for off through
''' SystemTweakHelper.RunHiddenCommand.
''' </summary>
Public Class PlainCommandTweak
    Implements Interfaces.IBooleanTweaker


    Public ReadOnly Property Title As String Implements Interfaces.IBooleanTweaker.Name
        Get
            Return Localizator.SG.Tr("0333", 2329)
        End Get
    End Property

    Public ReadOnly Property Description As String Implements Interfaces.IBooleanTweaker.Description
        Get
            Return Localizator.SG.Tr("0334", 2330)
        End Get
    End Property

    Public Property Enabled As Boolean Implements Interfaces.IBooleanTweaker.Value

        Set(ByVal value As Boolean)
            If value = True Then
                SystemTweakHelper.RunHiddenCommand("180")
            Else
                SystemTweakHelper.RunHiddenCommand("038")
            End If
        End Set

        Get
            ' No state is read back. The getter always returns False, so after setting True the
            ' control reads as off again.
            Return False
        End Get
    End Property

End Class
