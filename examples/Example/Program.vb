Imports System.IO
Imports Interfaces
Imports Scaners.Base

''' <summary>
''' Does a host's part: lists what the parts offer and sets some of it going.
''' Usage: Example.exe FOLDER (a relative folder for the file cleaner to look through).
''' </summary>
Module Program
    Function Main(ByVal args As String()) As Integer
        ' Returns 2 for wrong usage and 0 after a full run.
        If args.Length <> 1 Then
            Console.WriteLine("usage: Example.exe FOLDER")
            Return 2
        End If
        ' Open has to come before any tweak is read, since RegistrySettings falls back to defaults
        ' and drops writes until then.
        Utils.RegistrySettings.Open("Example", "Toolkit", New Guid("5b0c7a52-0d3e-4c1b-9a55-1f2a7c0e9d41"))
        ' CreateDirectory also returns a folder that already exists, so appData is the folder path
        ' on every run.
        Dim appData As String = Directory.CreateDirectory(Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "ToolkitExample")).FullName
        Utils.ErrorLogger.ConfigureLog("Example", Path.Combine(appData, "errors.log"))

        Dim booleans As New List(Of IBooleanTweaker)()
        Console.WriteLine("Tweaks:")
        ' Only types with a public parameterless constructor can be created here; a type
        ' implementing both interfaces is listed as a boolean tweak only, because the If comes
        ' first.
        For Each t As Type In GetType(SystemTweakHelper).Assembly.GetTypes()
            If t.GetConstructor(Type.EmptyTypes) Is Nothing Then Continue For
            If GetType(IBooleanTweaker).IsAssignableFrom(t) Then
                Dim tweak As IBooleanTweaker = DirectCast(Activator.CreateInstance(t), IBooleanTweaker)
                booleans.Add(tweak)
                Console.WriteLine("  [{0}] {1}", If(tweak.Value, "x", " "), tweak.Name)
            ElseIf GetType(IIntervalSelecter).IsAssignableFrom(t) Then
                Dim interval As IIntervalSelecter = DirectCast(Activator.CreateInstance(t), IIntervalSelecter)
                Console.WriteLine("  {0} ({1}..{2}): {3}", interval.Name, interval.MinVal, interval.MaxVal, ReadInterval(interval))
            End If
        Next

        ' This needs the scan to have found a UserRegistryOptionTweak; otherwise Find returns
        ' Nothing and the next line throws.
        Dim flipped As IBooleanTweaker = booleans.Find(Function(b) TypeOf b Is UserRegistryOptionTweak)
        Dim was As Boolean = flipped.Value
        flipped.Value = Not was
        Console.WriteLine("Flipped ""{0}"": {1} -> {2}", flipped.Name, was, flipped.Value)
        ' Writing the old value back leaves the stored setting as it was before the run.
        flipped.Value = was
        Console.WriteLine("and back: {0}", flipped.Value)

        Console.WriteLine("System tools found:")
        ' The four tool lists are walked one after another in this order.
        For Each list As IProgramsLauncherIcon() In New IProgramsLauncherIcon()() {SystemToolLauncher.GetSecurityTools(), SystemToolLauncher.GetDiskTools(),
                                                                              SystemToolLauncher.GetNetworkTools(), SystemToolLauncher.GetAccessoryTools()}
            For Each tool As IProgramsLauncherIcon In list
                Console.WriteLine("  {0}", tool.Name)
            Next
        Next

        ExclusionList.Load(appData)
        Dim scanner As New StartupEntryScanner()
        AddHandler scanner.ProgressChanged, Sub(s, e) Console.WriteLine("  startup entry {0} = ""{1}""", e.ValueName, e.ValueData)
        Console.WriteLine("Startup entries the registry scanner reports:")
        scanner.Run(False)

        ' Mono's directory listing takes the cleaner's "FOLDER\" literally: a link of that name leads it to the folder.
        Dim link As New ProcessStartInfo("ln", "-sfn " & args(0) & " '" & args(0) & "\'")
        ' Setting UseShellExecute to False runs ln directly, and WaitForExit makes sure the link
        ' exists before the cleaner lists the folder.
        link.UseShellExecute = False
        Process.Start(link).WaitForExit()
        ' The cleaner's options are changed only after CleanerConfig.Initialize has run.
        CleanerConfig.Initialize()
        CleanerConfig.Options.BadFileMasks.Add("*.tmp")
        CleanerConfig.Options.BadShortcuts = True
        CleanerConfig.Options.EmptyFolders = True
        Dim cleaner As New FileCleaner(args(0))
        AddHandler cleaner.ProgressChanged, Sub(s, item) Console.WriteLine("  {0} ({1} bytes, {2})", item.SourcePath, item.GetFields()(1), item.GetFields()(3))
        Console.WriteLine("Files the cleaner reports in {0}:", args(0))
        cleaner.Run(False)
        Console.WriteLine("Done: {0}", cleaner.Status)
        Return 0
    End Function

    Private Function ReadInterval(ByVal interval As IIntervalSelecter) As String
        Try
            ' Only a FormatException is turned into the "(nothing stored)" text; any other
            ' exception from Value passes up to Main.
            Return interval.Value.ToString()
        Catch ex As FormatException
            Return "(nothing stored)"
        End Try
    End Function
End Module
