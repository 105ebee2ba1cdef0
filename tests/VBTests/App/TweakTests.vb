Imports Interfaces

''' <summary>
''' Finds every Boolean and interval tweak class in the assembly holding SystemTweakHelper by
''' reflection and checks each against a freshly emptied registry. A Boolean tweak set True then
''' False must read those values back unless Unlike lists what it reads instead; an interval tweak
''' must start at its entry in Defaults and keep values it is given. Tweaks with no readable state
''' are left out of the reflective run and tested by the commands they log or the keys they move.
''' The helper test covers keys and values that are missing.
''' </summary>
Public Class TweakTests
    ' What a class reads after Value = True and after Value = False, where that is not what it set.
    Private Shared ReadOnly Unlike As New Dictionary(Of String, Boolean()) From {
        {"CurrentUserBinaryTweak", {True, True}},            ' a stored binary value never equals the number 0 it is compared with
        {"ClassesRootFileAssociationTweak", {True, True}},   ' the compared texts are hidden strings (empty here), so they always match
        {"ClassesRootShellVerbTweak", {True, True}},
        {"CurrentUserStringTweak", {True, True}},
        {"VistaRegistrySubkeyTweak", {False, False}}}        ' the stored number is compared with a hidden text (empty here)

    ' The command and key-moving tweaks hold no state to read; they get their own tests.
    Private Shared ReadOnly Stateless As String() = {"CommandToggleTweak", "PlainCommandTweak", "ClassesRootTweaker"}

    ''' <summary>
    ''' What each interval tweak reads from an empty registry; an interval type missing here fails
    ''' its case with KeyNotFoundException, except LocalMachineIntervalTweak, which is checked for
    ''' throwing instead.
    ''' </summary>
    Private Shared ReadOnly Defaults As New Dictionary(Of String, Integer) From {
        {"CurrentUserDelaySelector", 5000}, {"CurrentUserIntervalSelector", 400}, {"CurrentUserIntervalTweak", 5000},
        {"LocalMachineDelaySelector", 20000}, {"TimerIntervalSelector", 20000}}

    Public Shared Iterator Function BooleanTweaks() As IEnumerable(Of Type)
        For Each t As Type In GetType(SystemTweakHelper).Assembly.GetTypes()
            ' GetConstructor(Type.EmptyTypes) finds only a public parameterless constructor, which
            ' Activator needs below; it also drops the interface type itself, which has no
            ' constructor, and the listed stateless classes are skipped by name.
            If GetType(IBooleanTweaker).IsAssignableFrom(t) AndAlso t.GetConstructor(Type.EmptyTypes) IsNot Nothing AndAlso Array.IndexOf(Stateless, t.Name) < 0 Then Yield t
        Next
    End Function

    Public Shared Iterator Function IntervalTweaks() As IEnumerable(Of Type)
        For Each t As Type In GetType(SystemTweakHelper).Assembly.GetTypes()
            If GetType(IIntervalSelecter).IsAssignableFrom(t) Then Yield t
        Next
    End Function

    <TestCaseSource(NameOf(BooleanTweaks))>
    Public Sub BooleanTweakReadsBackWhatItSet(ByVal tweakType As Type)
        ' Each case starts from an empty registry so one tweak's stored values cannot decide
        ' another's reading.
        TestStore.EmptyRegistry()
        Dim tweak As IBooleanTweaker = DirectCast(Activator.CreateInstance(tweakType), IBooleanTweaker)
        Dim expected As Boolean() = If(Unlike.ContainsKey(tweakType.Name), Unlike(tweakType.Name), {True, False})
        tweak.Value = True
        Assert.AreEqual(expected(0), tweak.Value, "after True")
        tweak.Value = False
        Assert.AreEqual(expected(1), tweak.Value, "after False")
    End Sub

    <TestCaseSource(NameOf(IntervalTweaks))>
    Public Sub IntervalTweakStartsFromItsDefaultAndKeepsAValue(ByVal tweakType As Type)
        TestStore.EmptyRegistry()
        Dim tweak As IIntervalSelecter = DirectCast(Activator.CreateInstance(tweakType), IIntervalSelecter)
        If tweakType Is GetType(LocalMachineIntervalTweak) Then
            Assert.Throws(Of FormatException)(Function() tweak.Value) ' it has no default: the empty text is no number
        Else
            ' The default is read before anything is set, so it comes from the tweak itself and
            ' not from the registry.
            Assert.AreEqual(Defaults(tweakType.Name), tweak.Value, "default")
        End If
        ' Two values in range: one step above the minimum and the maximum itself; with MinVal 100,
        ' Step 50 and MaxVal 1000 that would be 150 and 1000.
        For Each value As Integer In {tweak.MinVal + tweak.Step, tweak.MaxVal}
            tweak.Value = value
            Assert.AreEqual(value, tweak.Value)
        Next
    End Sub

    <Test>
    Public Sub CommandTweaksRunTheirCommandsThroughCmd()
        ' Both command tweaks append to the programs log in the test home; deleting it first
        ' leaves only this test's four lines.
        Dim log As String = Path.Combine(TestStore.Home, "windows-programs.log")
        File.Delete(log)
        Dim toggle As IBooleanTweaker = New CommandToggleTweak()
        toggle.Value = True
        toggle.Value = False
        Dim plain As IBooleanTweaker = New PlainCommandTweak()
        plain.Value = True
        plain.Value = False
        ' Each Value assignment runs one command through cmd /c, logged in assignment order:
        ' toggle on, toggle off, plain on, plain off.
        Assert.AreEqual({"cmd.exe /c 173", "cmd.exe /c 041", "cmd.exe /c 180", "cmd.exe /c 038"}, File.ReadAllLines(log))
        Assert.IsFalse(toggle.Value)
    End Sub

    <Test>
    Public Sub ClassesRootTweakerMovesItsKeys()
        TestStore.EmptyRegistry()
        ' Key names come from StringLookup; the test builds the two keys the tweak moves under
        ' ClassesRoot.
        Dim first As String = StringLookup.a("´", 7), second As String = StringLookup.a("±", 5)
        ' One key carries a shell subkey with a default value and the other a number, so each move
        ' can be checked by content.
        Registry.ClassesRoot.CreateSubKey(first & "\shell").SetValue("", "open")
        Registry.ClassesRoot.CreateSubKey(second).SetValue("Kind", 3)

        Dim tweak As IBooleanTweaker = New ClassesRootTweaker()
        tweak.Value = True
        ' Turning on moves rather than copies: the first key is gone and its shell subkey and
        ' value appear under the new name.
        Assert.IsNull(Registry.ClassesRoot.OpenSubKey(first))
        Assert.AreEqual("open", Registry.ClassesRoot.OpenSubKey(StringLookup.a("¿", 8) & "\shell").GetValue(""))
        Assert.AreEqual(3, Registry.ClassesRoot.OpenSubKey(StringLookup.a("µ", 5)).GetValue("Kind"))

        ' Turned off, it moves the first key on under another name, as its hidden names say.
        tweak.Value = False
        Assert.IsNull(Registry.ClassesRoot.OpenSubKey(StringLookup.a("¿", 2)))
        Assert.AreEqual("open", Registry.ClassesRoot.OpenSubKey(StringLookup.a("¹", 1) & "\shell").GetValue(""))
        Assert.IsFalse(tweak.Value)
    End Sub

    <Test>
    Public Sub RegistryHelpersLeaveTheRootAndMissingKeysAlone()
        TestStore.EmptyRegistry()
        Registry.CurrentUser.CreateSubKey("Software\Kept").SetValue("a", 1)
        ' An empty path names the root itself, which the helper leaves in place, so Software\Kept
        ' survives.
        SystemTweakHelper.DeleteRegistryKey(Registry.CurrentUser, "")
        SystemTweakHelper.DeleteRegistryKey(Registry.CurrentUser, "Software\Missing")
        SystemTweakHelper.MoveRegistryKey(Registry.CurrentUser, "Software\Missing", "Software\Other")
        SystemTweakHelper.DeleteRegistryValue(Registry.CurrentUser, "Software\Missing", "a")
        Assert.AreEqual(1, Registry.CurrentUser.OpenSubKey("Software\Kept").GetValue("a"))
        Assert.IsNull(Registry.CurrentUser.OpenSubKey("Software\Other"))
        Assert.AreEqual("x", SystemTweakHelper.GetRegistryValueOrDefault(Registry.CurrentUser, "Software\Missing", "a", "x"))

        ' The kind decides the stored form: 42 passed with RegistryValueKind.String reads back as
        ' the text "42".
        SystemTweakHelper.SetRegistryValue(Registry.CurrentUser, "Software\Text", "n", 42, RegistryValueKind.String)
        Assert.AreEqual("42", Registry.CurrentUser.OpenSubKey("Software\Text").GetValue("n"))
    End Sub
End Class
