Imports System.Threading
Imports Scaners.Base

Public Class ResultsPanelTests
    ''' <summary>
    ''' Keeps running DoEvents every 10 ms until done is true or 30 seconds pass; the test waits on
    ''' the UI thread itself, so without DoEvents anything posted to that thread would never run.
    ''' </summary>
    Private Shared Sub PumpUntil(ByVal done As Func(Of Boolean))
        Dim limit As Date = Date.Now.AddSeconds(30)
        While Not done() AndAlso Date.Now < limit
            Application.DoEvents()
            Thread.Sleep(10)
        End While
        Assert.IsTrue(done(), "timed out")
    End Sub

    ''' <summary>
    ''' WinForms controls are created and shown here, so the test needs a single-threaded apartment.
    ''' </summary>
    <Test, Apartment(ApartmentState.STA)>
    Public Sub PanelCollectsTheFindingsAndActsOnTheCheckedOnes()
        ' Two .tmp files in an old tree plus a *.tmp bad-file mask give the cleaner exactly two
        ' findings; forgetting unselected items first keeps a.tmp from starting unchecked.
        FileCleanerTests.MakeOldTree("panelroot", "a.tmp", "b.tmp")
        CleanerConfig.Initialize()
        CleanerConfig.Options.BadFileMasks.Add("*.tmp")
        Dim appData As String = Directory.CreateDirectory("panelapp").FullName
        SavedListTests.ForgetUnselectedItems()
        FileCleanerTests.LinkBackslashName("panelroot")

        Using form As New Form()
            Dim host As New Panel(), action As New Button(), toggle As New Button(), status As New Label()
            form.Controls.AddRange(New Control() {host, action, toggle, status})
            form.Show()
            Dim scanner As New FileCleaner("panelroot")
            Dim statuses As New List(Of String)()
            AddHandler scanner.StatusChanged, Sub(s, e)
                                                  ' Locked because the handler and the assertion below
                                                  ' may run on different threads.
                                                  SyncLock statuses
                                                      statuses.Add(scanner.Status)
                                                  End SyncLock
                                              End Sub
            Dim panel As New ResultsPanel(Of FileSystemItem)(host, action, status, scanner, toggle, appData)
            Dim completed As Boolean, listed As List(Of FileSystemItem) = Nothing
            Dim changes As New List(Of String)()
            AddHandler panel.ScanCompleted, Sub(s, e) completed = True
            AddHandler panel.ItemChanged, Sub(s, item) changes.Add(item.FileName & If(item.IsVisible, "+", "-"))
            AddHandler panel.ItemsChanged, Sub(s, e) listed = e.Items

            Thread.Sleep(60) ' lets the first status through the label's 50 ms throttle
            panel.BeginScan(True)
            ' BeginScan disables the host at once, before any finding arrives.
            Assert.IsFalse(host.Enabled)
            PumpUntil(Function() completed)
            ' Sorted because the order in which the two files are found is not fixed.
            changes.Sort()
            Assert.AreEqual({"a.tmp+", "b.tmp+"}, changes)
            Assert.AreEqual("2", panel._countLabel.Text)
            Assert.IsTrue(action.Enabled)
            Assert.IsTrue(toggle.Enabled)
            ' The label ends up showing one of the statuses the scanner raised.
            Assert.Contains(status.Text, statuses)

            ' The toggle button raises ItemsChanged with every listed item.
            toggle.PerformClick()
            Assert.AreEqual(2, listed.Count)

            ' Left unchecked, a.tmp is remembered; checked, b.tmp leaves the list for the host to act on.
            panel._items.Find(Function(i) i.FileName = "a.tmp").Checked = False
            changes.Clear()
            ' The action removes the checked b.tmp and saves the unchecked a.tmp to excls.exc
            ' under appData.
            action.PerformClick()
            Assert.AreEqual({"b.tmp-"}, changes)
            Assert.AreEqual(1, panel.Count)
            Assert.AreEqual("1", panel._countLabel.Text)
            Assert.IsTrue(File.Exists(Path.Combine(appData, "excls.exc")))

            ' EndScan re-enables the host and clears the active flag.
            panel.EndScan()
            Assert.IsTrue(host.Enabled)
            Assert.IsFalse(panel.IsScanActive)

            ' A second scan reads the saved list back: a.tmp comes in unchecked, b.tmp checked.
            completed = False
            panel.BeginScan(True)
            PumpUntil(Function() completed)
            Assert.IsFalse(panel._items.Find(Function(i) i.FileName = "a.tmp").Checked)
            Assert.IsTrue(panel._items.Find(Function(i) i.FileName = "b.tmp").Checked)
        End Using
        ' Clears the remembered a.tmp so later tests start from no saved choices.
        SavedListTests.ForgetUnselectedItems()
    End Sub

    <Test>
    Public Sub ScanFinishesWhenNoHostHandlesCompletion()
        CleanerConfig.Initialize()
        ' No toggle button is passed and nothing subscribes to ScanCompleted.
        Dim panel As New ResultsPanel(Of FileSystemItem)(New Panel(), New Button(), New Label(), New FileCleaner("quietroot"), Directory.CreateDirectory("quietapp").FullName)
        Assert.DoesNotThrow(Sub() panel.BeginScan(False))
    End Sub
End Class
