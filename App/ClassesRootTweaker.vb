' Turns a setting on or off by moving registry keys under HKEY_CLASSES_ROOT through
' SystemTweakHelper.MoveRegistryKey, and exposes it through IBooleanTweaker, with Name and
' Description built from SG.Tr. Nothing is read back from the registry, so the getter reports no
' real current state.
Imports Microsoft.Win32
Imports Localizator
Imports Interfaces

Public Class ClassesRootTweaker
    Implements IBooleanTweaker


    Public ReadOnly Property Name As String Implements IBooleanTweaker.Name
        Get
            Return SG.Tr(StringLookup.a("¶", 4), 2346)
        End Get
    End Property

    Public ReadOnly Property Description As String Implements IBooleanTweaker.Description
        Get
            Return SG.Tr(StringLookup.a("¿", 2), 2347)
        End Get
    End Property

    Public Property IsEnabled As Boolean Implements IBooleanTweaker.Value
        Get
            ' The getter returns False whatever the registry holds, so a caller that reads
            ' IsEnabled right after setting it to True still sees False.
            Return False
        End Get
        Set(value As Boolean)
            ' Each branch makes two moves in order under HKEY_CLASSES_ROOT, and the False branch
            ' passes different strings from the True branch.
            If value = True Then
                SystemTweakHelper.MoveRegistryKey(Registry.ClassesRoot, StringLookup.a("´", 7), StringLookup.a("¿", 8))
                SystemTweakHelper.MoveRegistryKey(Registry.ClassesRoot, StringLookup.a("±", 5), StringLookup.a("µ", 5))
            Else
                SystemTweakHelper.MoveRegistryKey(Registry.ClassesRoot, StringLookup.a("¿", 2), StringLookup.a("¹", 1))
                SystemTweakHelper.MoveRegistryKey(Registry.ClassesRoot, StringLookup.a("³", 3), StringLookup.a("µ", 0))
            End If


        End Set
    End Property

End Class
