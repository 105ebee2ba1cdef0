Imports Microsoft.Win32
Imports Localizator


''' <summary>
''' Boolean tweak that writes two binary values under the current user's Policies keys: NoClose
''' under Explorer and LowRiskFileTypes under Associations. The on state is read from NoClose alone.
''' </summary>
Public Class CurrentUserBinaryTweak
    Implements Interfaces.IBooleanTweaker

    Public ReadOnly Property Name As String Implements Interfaces.IBooleanTweaker.Name
        Get
            Return SG.Tr("Open file location", 2309)
        End Get
    End Property

    Public ReadOnly Property Description As String Implements Interfaces.IBooleanTweaker.Description
        Get
            Return SG.Tr("Add Open file location to context menu", 2310)
        End Get
    End Property

    Public Property IsEnabled As Boolean Implements Interfaces.IBooleanTweaker.Value
        Get
            ' Only NoClose is checked, with 0 and True passed to IsRegistryValueMatch.
            ' LowRiskFileTypes plays no part in the reported state, so deleting it by hand leaves
            ' the toggle unchanged.
            Return SystemTweakHelper.IsRegistryValueMatch(Microsoft.Win32.Registry.CurrentUser, "Software\Microsoft\Windows\CurrentVersion\Policies\Explorer", "NoClose", 0, True)
        End Get
        Set(ByVal value As Boolean)
            ' An upper bound of 3 makes four elements, so this array holds 25, 0, 0, 0.
            Dim _9bytes(3) As Byte
            _9bytes(0) = 25

            ' Four zero bytes, the same length as the array above.
            Dim zeros(3) As Byte

            ' On: NoClose gets the zero bytes and LowRiskFileTypes gets 25, 0, 0, 0. Off: the 25,
            ' 0, 0, 0 bytes move to NoClose and LowRiskFileTypes is deleted. Each set touches both
            ' values.
            If value Then
                SystemTweakHelper.SetRegistryValue(Microsoft.Win32.Registry.CurrentUser, "Software\Microsoft\Windows\CurrentVersion\Policies\Explorer", "NoClose", zeros, RegistryValueKind.Binary)
                SystemTweakHelper.SetRegistryValue(Microsoft.Win32.Registry.CurrentUser, "Software\Microsoft\Windows\CurrentVersion\Policies\Associations", "LowRiskFileTypes", _9bytes, RegistryValueKind.Binary)
            Else
                SystemTweakHelper.SetRegistryValue(Microsoft.Win32.Registry.CurrentUser, "Software\Microsoft\Windows\CurrentVersion\Policies\Explorer", "NoClose", _9bytes, RegistryValueKind.Binary)
                SystemTweakHelper.DeleteRegistryValue(Microsoft.Win32.Registry.CurrentUser, "Software\Microsoft\Windows\CurrentVersion\Policies\Associations", "LowRiskFileTypes")
            End If
        End Set
    End Property

End Class


''' <summary>
''' Boolean tweak over HKEY_CLASSES_ROOT whose key paths, value names and data all come from
''' StringLookup.a by index. The state is a single comparison, and switching on writes four values.
''' </summary>
Public Class ClassesRootFileAssociationTweak
    Implements Interfaces.IBooleanTweaker

    Public ReadOnly Property Name As String Implements Interfaces.IBooleanTweaker.Name
        Get
            Return SG.Tr("Disable library cache", 2311)
        End Get
    End Property

    Public ReadOnly Property Description As String Implements Interfaces.IBooleanTweaker.Description
        Get
            Return SG.Tr("Always search your file system directly for files, ignore libraries", 2312)
        End Get
    End Property

    Public Property IsEnabled As Boolean Implements Interfaces.IBooleanTweaker.Value
        Get
            ' Convert.ToString turns the value read under lookup key 5 into a string. The tweak
            ' reports on only when that string equals lookup string 7.
            Dim tmp As String = Convert.ToString(SystemTweakHelper.GetRegistryValueOrDefault(Microsoft.Win32.Registry.ClassesRoot, StringLookup.a("", 5), "", Nothing))
            Return tmp = StringLookup.a("", 7)
        End Get
        Set(ByVal value As Boolean)
            ' Each write stands alone. Nothing here undoes the earlier writes if a later one does
            ' not take effect.
            If value Then
                SystemTweakHelper.SetRegistryValue(Microsoft.Win32.Registry.ClassesRoot, StringLookup.a("", 1), "", StringLookup.a("", 3), Microsoft.Win32.RegistryValueKind.[String])
                SystemTweakHelper.SetRegistryValue(Microsoft.Win32.Registry.ClassesRoot, StringLookup.a("", 5), StringLookup.a("", 1), "", Microsoft.Win32.RegistryValueKind.[String])
                SystemTweakHelper.SetRegistryValue(Microsoft.Win32.Registry.ClassesRoot, StringLookup.a("", 3), "", StringLookup.a("", 6), Microsoft.Win32.RegistryValueKind.[String])
                SystemTweakHelper.SetRegistryValue(Microsoft.Win32.Registry.ClassesRoot, StringLookup.a("", 7), StringLookup.a("", 1), StringLookup.a("", 2), Microsoft.Win32.RegistryValueKind.[String])
            Else
                ' Switching off deletes only the key from lookup 1, the path of the first write.
                ' The keys written by the other three calls are left in place.
                SystemTweakHelper.DeleteRegistryKey(Microsoft.Win32.Registry.ClassesRoot, StringLookup.a("", 1))
            End If
        End Set
    End Property

End Class

''' <summary>
''' Boolean tweak over HKEY_CLASSES_ROOT that writes eight string values when switched on and
''' deletes two keys when switched off. The reported state needs two reads to agree.
''' </summary>
Public Class ClassesRootShellVerbTweak
    Implements Interfaces.IBooleanTweaker


    Public ReadOnly Property Name As String Implements Interfaces.IBooleanTweaker.Name
        Get
            Return SG.Tr("Unclose applications", 2313)
        End Get
    End Property

    Public ReadOnly Property Description As String Implements Interfaces.IBooleanTweaker.Description
        Get
            Return SG.Tr("Don't ask me, just do it", 2314)
        End Get
    End Property

    Public Property IsEnabled As Boolean Implements Interfaces.IBooleanTweaker.Value
        Get
            ' The two reads use lookup key paths 3 and 6.
            Dim tmp As String = Convert.ToString(SystemTweakHelper.GetRegistryValueOrDefault(Microsoft.Win32.Registry.ClassesRoot, StringLookup.a("", 3), "", Nothing))
            Dim tmp2 As String = Convert.ToString(SystemTweakHelper.GetRegistryValueOrDefault(Microsoft.Win32.Registry.ClassesRoot, StringLookup.a("", 6), "", Nothing))
            ' True only when the first read equals lookup 4 and the second equals lookup 1.
            ' AndAlso skips the second comparison once the first fails.
            Return tmp = StringLookup.a("", 4) AndAlso tmp2 = StringLookup.a("", 1)
        End Get
        Set(ByVal value As Boolean)
            ' The first and last writes both target the key from lookup 5, so that key gets two
            ' values. The other six writes each go to a different lookup path.
            If value Then
                SystemTweakHelper.SetRegistryValue(Microsoft.Win32.Registry.ClassesRoot, StringLookup.a("", 5), "", StringLookup.a("", 1), Microsoft.Win32.RegistryValueKind.[String])
                SystemTweakHelper.SetRegistryValue(Microsoft.Win32.Registry.ClassesRoot, StringLookup.a("", 0), StringLookup.a("", 5), "", Microsoft.Win32.RegistryValueKind.[String])
                SystemTweakHelper.SetRegistryValue(Microsoft.Win32.Registry.ClassesRoot, StringLookup.a("", 6), "", StringLookup.a("", 6), Microsoft.Win32.RegistryValueKind.[String])
                SystemTweakHelper.SetRegistryValue(Microsoft.Win32.Registry.ClassesRoot, StringLookup.a("", 1), StringLookup.a("", 6), StringLookup.a("", 2), Microsoft.Win32.RegistryValueKind.[String])

                SystemTweakHelper.SetRegistryValue(Microsoft.Win32.Registry.ClassesRoot, StringLookup.a("", 8), "", StringLookup.a("", 0), Microsoft.Win32.RegistryValueKind.[String])
                SystemTweakHelper.SetRegistryValue(Microsoft.Win32.Registry.ClassesRoot, StringLookup.a("", 4), StringLookup.a("", 2), "", Microsoft.Win32.RegistryValueKind.[String])

                SystemTweakHelper.SetRegistryValue(Microsoft.Win32.Registry.ClassesRoot, StringLookup.a("", 7), "", StringLookup.a("", 4), Microsoft.Win32.RegistryValueKind.[String])

                SystemTweakHelper.SetRegistryValue(Microsoft.Win32.Registry.ClassesRoot, StringLookup.a("", 5), StringLookup.a("", 5), StringLookup.a("", 0), Microsoft.Win32.RegistryValueKind.[String])
            Else
                ' Off deletes the keys from lookups 7 and 8, two of the eight paths written above.
                ' The other six paths keep their values.
                SystemTweakHelper.DeleteRegistryKey(Microsoft.Win32.Registry.ClassesRoot, StringLookup.a("", 7))
                SystemTweakHelper.DeleteRegistryKey(Microsoft.Win32.Registry.ClassesRoot, StringLookup.a("", 8))
            End If
        End Set
    End Property

End Class

''' <summary>
''' Boolean tweak over a HKEY_LOCAL_MACHINE DWORD using 4 for on and 2 for off, and carrying the
''' VistaOnly attribute.
''' </summary>
<Interfaces.VistaOnly()>
Public Class VistaOnlyLocalMachineTweak
    Implements Interfaces.IBooleanTweaker


    Public ReadOnly Property Name As String Implements Interfaces.IBooleanTweaker.Name
        Get
            Return SG.Tr("Disable found updates messages", 2315)
        End Get
    End Property

    Public ReadOnly Property Description As String Implements Interfaces.IBooleanTweaker.Description
        Get
            Return SG.Tr("Window update service will stay silent about found updates", 2316)
        End Get
    End Property

    Public Property IsEnabled As Boolean Implements Interfaces.IBooleanTweaker.Value
        Get
            ' A missing value comes back as the fallback 0, which is neither code.
            Dim tmp As Integer = Convert.ToInt32(SystemTweakHelper.GetRegistryValueOrDefault(Microsoft.Win32.Registry.LocalMachine, StringLookup.a("", 7), StringLookup.a("", 4), 0))
            If tmp = 4 Then
                Return True
            ElseIf tmp = 2 Then
                Return False
            End If
            ' Returning Nothing from a Boolean property yields False, so only a stored 4 reads as
            ' on.
            Return Nothing
        End Get
        Set(ByVal value As Boolean)
            ' Both branches write to the key from lookup 2, under different value names: lookup 8
            ' for on and lookup 0 for off. The getter reads key lookup 7, value lookup 4.
            If value Then
                SystemTweakHelper.SetRegistryValue(Microsoft.Win32.Registry.LocalMachine, StringLookup.a("", 2), StringLookup.a("", 8), 4, RegistryValueKind.DWord)
            Else
                SystemTweakHelper.SetRegistryValue(Microsoft.Win32.Registry.LocalMachine, StringLookup.a("", 2), StringLookup.a("", 0), 2, RegistryValueKind.DWord)
            End If
        End Set
    End Property

End Class

''' <summary>
''' Interval selector over a current-user string value, offered from 2000 to 20000 in steps of 2000.
''' These are the same ten positions as CurrentUserDelaySelector.
''' </summary>
Public Class TimerIntervalSelector
    Implements Interfaces.IIntervalSelecter
    Public ReadOnly Property Name As String Implements Interfaces.IIntervalSelecter.Name
        Get
            Return SG.Tr("Cache max size", 2317)
        End Get
    End Property

    Public ReadOnly Property Description As String Implements Interfaces.IIntervalSelecter.Description
        Get
            Return SG.Tr("Maximum size of cache in MB", 2318)
        End Get
    End Property

    Public Property Interval As Integer Implements Interfaces.IIntervalSelecter.Value
        Get
            ' 20000, the maximum, is the fallback when the value is missing. The read uses lookups
            ' 5 and 6 for the key and the value name.
            Return Convert.ToInt32(SystemTweakHelper.GetRegistryValueOrDefault(Microsoft.Win32.Registry.CurrentUser, StringLookup.a("", 5), StringLookup.a("", 6), 20000))
        End Get
        Set(ByVal value As Integer)
            ' The write uses lookups 0 and 3 and stores the integer as RegistryValueKind.String,
            ' which is why the getter parses with Convert.ToInt32.
            SystemTweakHelper.SetRegistryValue(Microsoft.Win32.Registry.CurrentUser, StringLookup.a("", 0), StringLookup.a("", 3), value, RegistryValueKind.String)
        End Set
    End Property

    Public ReadOnly Property MaxInterval As Integer Implements Interfaces.IIntervalSelecter.MaxVal
        Get
            Return 20000
        End Get
    End Property

    Public ReadOnly Property MinInterval As Integer Implements Interfaces.IIntervalSelecter.MinVal
        Get
            Return 2000
        End Get
    End Property


    Public ReadOnly Property IntervalStep As Integer Implements Interfaces.IIntervalSelecter.Step
        Get
            Return 2000
        End Get
    End Property


End Class

''' <summary>
''' Boolean tweak over a current-user DWORD that is 1 when switched on and 0 when switched off.
''' </summary>
Public Class CurrentUserDwordTweak
    Implements Interfaces.IBooleanTweaker

    Public ReadOnly Property Name As String Implements Interfaces.IBooleanTweaker.Name
        Get
            Return SG.Tr("Display all logical drives", 2319)
        End Get
    End Property

    Public ReadOnly Property Description As String Implements Interfaces.IBooleanTweaker.Description
        Get
            Return SG.Tr("Show usual reflection of your drives in explorer", 2320)
        End Get
    End Property

    Public Property IsEnabled As Boolean Implements Interfaces.IBooleanTweaker.Value
        Get
            ' The state goes through IsRegistryValueMatch with 0 and True, the same call shape the
            ' current-user DWORD tweaks in Registry.vb use.
            Return SystemTweakHelper.IsRegistryValueMatch(Microsoft.Win32.Registry.CurrentUser, StringLookup.a("", 4), StringLookup.a("", 0), 0, True)
        End Get
        Set(ByVal value As Boolean)
            ' Each branch addresses its key and value with its own pair of lookup indices: 1 and 3
            ' for on, 2 and 7 for off.
            If value Then
                SystemTweakHelper.SetRegistryValue(Microsoft.Win32.Registry.CurrentUser, StringLookup.a("", 1), StringLookup.a("", 3), 1, RegistryValueKind.DWord)
            Else
                SystemTweakHelper.SetRegistryValue(Microsoft.Win32.Registry.CurrentUser, StringLookup.a("", 2), StringLookup.a("", 7), 0, RegistryValueKind.DWord)
            End If
        End Set
    End Property
End Class

''' <summary>
''' Boolean tweak over a current-user string value that is written when switched on and deleted when
''' switched off.
''' </summary>
Public Class CurrentUserStringTweak
    Implements Interfaces.IBooleanTweaker

    Public ReadOnly Property Name As String Implements Interfaces.IBooleanTweaker.Name
        Get
            Return SG.Tr("RunOnce", 2321)
        End Get
    End Property

    Public ReadOnly Property Description As String Implements Interfaces.IBooleanTweaker.Description
        Get
            Return SG.Tr("Remove run-once subkey", 2322)
        End Get
    End Property

    Public Property IsEnabled As Boolean Implements Interfaces.IBooleanTweaker.Value
        Get
            ' TryCast yields Nothing instead of throwing when the stored value is not a string,
            ' such as a DWORD. The other classes here use Convert.ToString instead.
            Dim tmp As String = TryCast(SystemTweakHelper.GetRegistryValueOrDefault(Microsoft.Win32.Registry.CurrentUser, StringLookup.a("", 6), StringLookup.a("", 2), Nothing), String)
            Return tmp = StringLookup.a("", 8)
        End Get
        Set(ByVal value As Boolean)
            If value Then
                SystemTweakHelper.SetRegistryValue(Microsoft.Win32.Registry.CurrentUser, StringLookup.a("", 4), StringLookup.a("", 5), StringLookup.a("", 4), RegistryValueKind.String)
            Else
                ' The value is removed rather than given an off marker, so the getter's comparison
                ' then runs against the missing-value fallback.
                SystemTweakHelper.DeleteRegistryValue(Microsoft.Win32.Registry.CurrentUser, StringLookup.a("", 8), StringLookup.a("", 3))
            End If
        End Set
    End Property
End Class
