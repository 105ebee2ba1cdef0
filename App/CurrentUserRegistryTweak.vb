Imports Microsoft.Win32

''' <summary>
''' Boolean tweak over the DWORD EnableTaskbarThumbnailPreview under the current user's
''' Explorer\Advanced key.
''' </summary>
Public Class CurrentUserRegistryTweak
    Implements Interfaces.IBooleanTweaker


    Public ReadOnly Property Title As String Implements Interfaces.IBooleanTweaker.Name
        Get
            Return "Show thumbnails"
        End Get
    End Property

    Public ReadOnly Property Description As String Implements Interfaces.IBooleanTweaker.Description
        Get
            Return ""
        End Get
    End Property

    Public Property Enabled As Boolean Implements Interfaces.IBooleanTweaker.Value

        Set(ByVal value As Boolean)
            ' True writes 1 and False writes 0. Both branches use the same key and value name and
            ' differ only in the data.
            If value = True Then
                SystemTweakHelper.SetRegistryValue(Registry.CurrentUser, "Software\Microsoft\Windows\CurrentVersion\Explorer\Advanced", "EnableTaskbarThumbnailPreview", 1, RegistryValueKind.DWord)
            Else
                SystemTweakHelper.SetRegistryValue(Registry.CurrentUser, "Software\Microsoft\Windows\CurrentVersion\Explorer\Advanced", "EnableTaskbarThumbnailPreview", 0, RegistryValueKind.DWord)
            End If
        End Set

        Get
            ' The state goes through IsRegistryValueMatch with 0 and True rather than a direct
            ' read of the DWORD, so it follows that helper's rule, not a plain test for 1.
            Return SystemTweakHelper.IsRegistryValueMatch(Registry.CurrentUser, "Software\Microsoft\Windows\CurrentVersion\Explorer\Advanced", "EnableTaskbarThumbnailPreview", 0, True)
        End Get
    End Property

End Class
