Imports Scaners.Base
Imports Utils

Public Class RegistryScannerTests
    ''' <summary>
    ''' Collects what one Scan call saw: each ProgressChanged argument in arrival order, the
    ''' scanner's Status at every StatusChanged, and whether Finished was raised.
    ''' </summary>
    Private Class ScanResult
        Public ReadOnly Entries As New List(Of ActionArgs)()
        Public ReadOnly Statuses As New List(Of String)()
        Public Finished As Boolean
    End Class

    ''' <summary>
    ''' Returns StringDecryptor.Decode of value with seed; the tests feed the same encoded text with
    ''' different seeds to build the key names the scanners look for, so no key name is spelled out
    ''' here.
    ''' </summary>
    Friend Shared Function D(ByVal value As String, ByVal seed As Integer) As String
        Return StringDecryptor.Decode(value, seed)
    End Function

    ' Drops a list with additions and loads an empty one.
    Friend Shared Sub ResetExclusions()
        ' Saving first writes out any exclusions an earlier test added, so they are not carried
        ' over; both folders are relative to the current directory, which TestStore points at a
        ' fresh work folder.
        ExclusionList.Save(Directory.CreateDirectory("dropped").FullName)
        ExclusionList.Load(Directory.CreateDirectory("noexclusions").FullName)
    End Sub

    ''' <summary>
    ''' Subscribes to all three events, then calls Run(False); the callers assert on the result
    ''' straight after, which holds only because Run(False) raises its events before returning.
    ''' </summary>
    Private Shared Function Scan(ByVal scanner As RegistryEntryBase, Optional ByVal stopAtFirstStatus As Boolean = False) As ScanResult
        Dim result As New ScanResult()
        AddHandler scanner.ProgressChanged, Sub(s, e) result.Entries.Add(e)
        AddHandler scanner.StatusChanged, Sub(s, e)
                                              result.Statuses.Add(scanner.Status)
                                              ' With stopAtFirstStatus set, the very first status
                                              ' change calls Notify, which the stop test expects
                                              ' to end the scan before any entry is reported.
                                              If stopAtFirstStatus Then scanner.Notify()
                                          End Sub
        ' Finished is declared on IEventNotifier(Of ActionArgs), so the scanner is cast to that
        ' interface to subscribe to it.
        AddHandler DirectCast(scanner, IEventNotifier(Of ActionArgs)).Finished, Sub(s, e) result.Finished = True
        scanner.Run(False)
        Return result
    End Function

    Private Shared Function ValueNames(ByVal result As ScanResult) As String()
        Return result.Entries.ConvertAll(Function(e) e.ValueName).ToArray()
    End Function

    ''' <summary>
    ''' Runs before every test so exclusions and registry contents from one test cannot change the
    ''' next one's findings.
    ''' </summary>
    <SetUp>
    Public Sub CleanStore()
        ResetExclusions()
        TestStore.EmptyRegistry()
    End Sub

    <Test>
    Public Sub StartupEntryScannerReportsEmptyStartupEntries()
        Dim clean As ScanResult = Scan(New StartupEntryScanner())
        ' An empty store gives no entries, yet the scan still finishes and reports at least one
        ' status.
        Assert.IsEmpty(clean.Entries)
        Assert.IsTrue(clean.Finished)
        Assert.IsNotEmpty(clean.Statuses)

        Registry.LocalMachine.SetValue("orphan", "")
        Registry.LocalMachine.SetValue("tool", "C:\Tools\tool.exe")
        ' The two startup lists it reads are both hidden key names that open the same key here.
        Dim found As ScanResult = Scan(New StartupEntryScanner())
        ' "tool" holds a path and is skipped; only "orphan", whose data is empty, is reported.
        Assert.AreEqual({"orphan", "orphan"}, ValueNames(found))
        Assert.IsTrue(found.Entries.TrueForAll(Function(e) e.Checked AndAlso e.ValueData = ""))

        ' Excluding each reported root and key path is enough for the third scan to report
        ' nothing.
        For Each entry As ActionArgs In found.Entries
            ExclusionList.AddExclusion(entry.RootKeyName, entry.KeyPath)
        Next
        Assert.IsEmpty(Scan(New StartupEntryScanner()).Entries)
    End Sub

    <Test>
    Public Sub ZeroValueScannerReportsZeroValues()
        Registry.LocalMachine.SetValue("zero", "0")
        Registry.LocalMachine.SetValue("five", "5")
        Registry.LocalMachine.SetValue("text", "abc")
        Dim found As ScanResult = Scan(New ZeroValueScanner())
        ' Only data equal to "0" is reported; "5" and the non-numeric "abc" are not.
        Assert.AreEqual({"zero"}, ValueNames(found))
        Assert.AreEqual("0", found.Entries(0).ValueData)
    End Sub

    <Test>
    Public Sub RunEntryScannerLogsEachFailedCheckAndGoesOn()
        ' Configuring a log for this test alone means the match count below reflects only this
        ' scan's two values.
        Dim log As String = Path.GetFullPath("run-scan.log")
        ErrorLogger.ConfigureLog("Tests", log)
        Registry.LocalMachine.SetValue("first", "C:\Missing\first.exe")
        Registry.LocalMachine.SetValue("second", "C:\Missing\second.exe")
        ' Its rules compare with hidden patterns, which a plain missing path does not meet; the
        ' second check looks beside the system folder, which is "" here and throws.
        Dim found As ScanResult = Scan(New RunEntryScanner())
        Assert.IsEmpty(found.Entries)
        Assert.IsTrue(found.Finished)
        ' Two ArgumentException records, no entries and a raised Finished show one failure logged
        ' per value with the scan carrying on.
        Assert.AreEqual(2, Text.RegularExpressions.Regex.Matches(File.ReadAllText(log), "System.ArgumentException").Count)
    End Sub

    <Test>
    Public Sub RegistryScannerReportsATypeWithAnEmptyHandler()
        ' The keys built with seeds 6 and 7 alone do not make a finding.
        For Each seed As Integer In {6, 7}
            Registry.ClassesRoot.CreateSubKey(D("WWGBEN@", seed))
        Next
        Assert.IsEmpty(Scan(New RegistryScanner()).Entries)

        Dim handler As String = D("WWGBEN@", 8)
        ' The type is registered under the seed-0 name and gets a handler key at two paths built
        ' with seeds 4, 2 and 8; only the path joined by the seed-2 text is reported.
        Registry.ClassesRoot.CreateSubKey(D("WWGBEN@", 0) & "\mytype")
        Registry.ClassesRoot.CreateSubKey(D("WWGBEN@", 4) & "mytype\" & handler)
        Registry.ClassesRoot.CreateSubKey(D("WWGBEN@", 4) & "mytype" & D("WWGBEN@", 2) & handler)
        Dim found As ScanResult = Scan(New RegistryScanner())
        Assert.AreEqual(1, found.Entries.Count)
        Assert.AreEqual(D("WWGBEN@", 4) & "mytype" & D("WWGBEN@", 2) & handler, found.Entries(0).KeyPath)
    End Sub

    <Test>
    Public Sub RegistryScanner2FindsNothingItCannotOpen()
        ' Its keys are hidden names that Mono's file-backed store cannot hold (they are no valid
        ' file names), so here it can only be seen to run through and finish.
        Dim found As ScanResult = Scan(New RegistryScanner2())
        Assert.IsEmpty(found.Entries)
        Assert.IsTrue(found.Finished)
    End Sub

    <Test>
    Public Sub RegistryScanner3ReportsAnEntryWhoseKeyIsEmpty()
        ' Nothing to report in an empty store.
        Assert.IsEmpty(Scan(New RegistryScanner3()).Entries)
        ' Two keys named "gone", one under each of two roots built with seeds 3 and 6, both
        ' created without values.
        Registry.LocalMachine.CreateSubKey(D("@X]`Z~iqw~x]`Z~uqu|o~u]`Z~Ym}i}]", 3) & "\gone")
        Registry.LocalMachine.CreateSubKey(D("@X]`Z~uqu|o~u]`Z~xeoYm}i}]{t|{q~r]", 6) & "gone")
        Dim found As ScanResult = Scan(New RegistryScanner3())
        Assert.AreEqual(1, found.Entries.Count)
        StringAssert.EndsWith("gone", found.Entries(0).KeyPath)

        ' Giving the seed-6 key a DisplayName value is enough for the scanner to stop reporting
        ' it.
        Registry.LocalMachine.CreateSubKey(D("@X]`Z~uqu|o~u]`Z~xeoYm}i}]{t|{q~r]", 6) & "gone").SetValue("DisplayName", "Gone")
        Assert.IsEmpty(Scan(New RegistryScanner3()).Entries)
    End Sub

    <Test>
    Public Sub ScansStoppedThroughNotifyEndWithTheStopStatus()
        ' Data that StartupEntryScanner and ZeroValueScanner would otherwise report, so an empty
        ' result proves the stop came before any entry.
        Registry.LocalMachine.SetValue("orphan", "")
        Registry.LocalMachine.SetValue("zero", "0")
        Dim scanners As RegistryEntryBase() = {New RegistryScanner(), New RegistryScanner2(), New RegistryScanner3(),
                                               New RunEntryScanner(), New StartupEntryScanner(), New ZeroValueScanner()}
        For Each scanner As RegistryEntryBase In scanners
            Dim stopped As ScanResult = Scan(scanner, stopAtFirstStatus:=True)
            Assert.IsEmpty(stopped.Entries, scanner.GetType().Name)
            Assert.IsTrue(stopped.Finished)
            ' Each scanner, after being stopped by Notify, ends with this status and no longer
            ' runs.
            Assert.AreEqual("Scan aborting by application shutdown", scanner.Status)
            Assert.IsFalse(scanner.IsRunning)
        Next
    End Sub

    <Test>
    Public Sub AScanPausesAfterItsRandomEntryLimit()
        ' Sixty empty values, more than the top of the range asserted below.
        For i As Integer = 1 To 60
            Registry.LocalMachine.SetValue("orphan" & i, "")
        Next
        Dim found As ScanResult = Scan(New StartupEntryScanner())
        ' The scan pauses after a randomly chosen number of entries, which must fall between 20
        ' and 44, and its last status records the pause.
        Assert.That(found.Entries.Count, [Is].InRange(20, 44))
        Assert.AreEqual("Scan stopping by user", found.Statuses(found.Statuses.Count - 1))
    End Sub
End Class
