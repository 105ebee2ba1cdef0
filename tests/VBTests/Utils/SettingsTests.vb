Imports Interfaces
Imports Utils

Public Class RegistrySettingsTests
    <Test>
    Public Sub ValuesRoundTripThroughTheStore()
        Dim appId As Guid = Guid.NewGuid()
        ' Opens settings for an application name, a section and an application id.
        RegistrySettings.Open("Tests", "RoundTrip", appId)
        RegistrySettings.SetValue("flag", True)
        RegistrySettings.SetValue("count", 42)
        RegistrySettings.SetValue("tint", Color.FromArgb(255, 10, 20, 30))
        RegistrySettings.SetClassValue("channel", "beta")
        RegistrySettings.SetValue("window", New Size(640, 480))
        RegistrySettings.SetValue("origin", New Point(-30, 40))

        RegistrySettings.Open("Tests", "RoundTrip", appId) ' a new cache: what follows is read from the store
        Assert.IsTrue(RegistrySettings.GetValue("flag", False))
        Assert.AreEqual(42, RegistrySettings.GetValue("count", 0))
        ' Compared by ToArgb because Color equality also compares how the colour was made, not
        ' just its channels.
        Assert.AreEqual(Color.FromArgb(255, 10, 20, 30).ToArgb(), RegistrySettings.GetValue("tint", Color.Empty).ToArgb())
        Assert.AreEqual("beta", RegistrySettings.GetClassValue("channel", ""))
        Assert.AreEqual(New Size(640, 480), RegistrySettings.GetValue("window", Size.Empty))
        Assert.AreEqual(New Point(-30, 40), RegistrySettings.GetValue("origin", Point.Empty))
        ' Names never stored return the default passed in.
        Assert.AreEqual(7, RegistrySettings.GetValue("missing", 7))
        Assert.AreEqual("none", RegistrySettings.GetClassValue("missing", "none"))
    End Sub

    <Test>
    Public Sub StoredTextFormsBecomeSizeAndPoint()
        ' Writes text forms straight into Software\Tests\Forms, the key that Open("Tests",
        ' "Forms") reads, as the asserts show.
        Using key As RegistryKey = Registry.CurrentUser.CreateSubKey("Software\Tests\Forms")
            key.SetValue("window", "size[w=640,h=480]")
            key.SetValue("origin", "[p=30,y=40]")
        End Using
        RegistrySettings.Open("Tests", "Forms", Guid.NewGuid())
        ' "size[w=640,h=480]" is read as a Size and "[p=30,y=40]" as a Point.
        Assert.AreEqual(New Size(640, 480), RegistrySettings.GetValue("window", Size.Empty))
        Assert.AreEqual(New Point(30, 40), RegistrySettings.GetValue("origin", Point.Empty))
    End Sub

    <Test>
    Public Sub SettingObjectsReadAndWriteThroughTheStore()
        RegistrySettings.Open("Tests", "Objects", Guid.NewGuid())
        ' The arguments are read back as a display name and description for the toggle, and as
        ' value, minimum, maximum and step 5, 1, 60, 2 for the interval.
        Dim toggle As IBooleanTweaker = New BooleanSetting("Sounds", "sounds", "Play sounds", False)
        Dim interval As IIntervalSelecter = New IntervalSetting("delay", "Delay", "Seconds to wait", 5, 1, 60, 2)
        Assert.AreEqual({"Sounds", "Play sounds"}, {toggle.Name, toggle.Description})
        Assert.IsFalse(toggle.Value)
        Assert.AreEqual({"Delay", "Seconds to wait"}, {interval.Name, interval.Description})
        Assert.AreEqual({5, 1, 60, 2}, {interval.Value, interval.MinVal, interval.MaxVal, interval.Step})

        toggle.Value = True
        interval.Value = 30
        ' After the setters run, a reopen with a new id still reads the stored values through the
        ' objects and through the shared Get methods by key.
        RegistrySettings.Open("Tests", "Objects", Guid.NewGuid())
        Assert.IsTrue(toggle.Value)
        Assert.IsTrue(BooleanSetting.Get("sounds"))
        Assert.AreEqual(30, IntervalSetting.Get("delay", 5))
    End Sub
End Class

Public Class SettingsPersistenceTests
    ''' <summary>
    ''' Counts calls and can be made to fail on Save; RefreshValue implements IRefreshable, so
    ''' IRestorable or ISaveable must inherit that interface.
    ''' </summary>
    Private Class FakeSetting
        Implements IRestorable, ISaveable
        Public Modified As Boolean, Restored As Integer, Refreshed As Integer, Saved As Integer, FailSave As Boolean

        Public Function IsModified() As Boolean Implements IRestorable.IsModified
            Return Modified
        End Function
        Public Sub Restore() Implements IRestorable.Restore
            Restored += 1
            Modified = False
        End Sub
        ''' <summary>
        ''' Counted so the restore test can check that only changed settings are refreshed.
        ''' </summary>
        Public Sub RefreshValue() Implements IRefreshable.RefreshValue
            Refreshed += 1
        End Sub
        Public Sub Save() Implements ISaveable.Save
            If FailSave Then Throw New InvalidOperationException("disk full")
            Saved += 1
        End Sub
    End Class

    <Test>
    Public Sub RestoreAllRevertsOnlyChangedSettings()
        Dim changed As New FakeSetting With {.Modified = True}
        Dim untouched As New FakeSetting()
        SettingsPersistence.RegisterRestorable(changed)
        SettingsPersistence.RegisterRestorable(untouched)
        Assert.IsTrue(SettingsPersistence.HasUnsavedChanges())

        SettingsPersistence.RestoreAll()
        ' Only the modified setting is restored and refreshed, and restoring clears its modified
        ' flag.
        Assert.AreEqual({1, 1, 0, 0}, {changed.Restored, changed.Refreshed, untouched.Restored, untouched.Refreshed})
        Assert.IsFalse(SettingsPersistence.HasUnsavedChanges())
    End Sub

    <Test>
    Public Sub SaveAllGoesOnPastAFailingSaveable()
        Dim failing As New FakeSetting With {.FailSave = True}
        Dim good As New FakeSetting()
        SettingsPersistence.RegisterSaveable(failing)
        SettingsPersistence.RegisterSaveable(good)
        ' SaveAll keeps going after the first saveable throws, so the second is still saved once.
        SettingsPersistence.SaveAll()
        Assert.AreEqual(1, good.Saved)
    End Sub
End Class
