' Builds lists of Windows utilities grouped into system, security, disk, network and accessory
' categories, and each entry acts as both a launcher icon and a launcher. Each Get...Tools
' function builds candidate paths from the system and Program Files folders and passes each one
' through TryCreate. TryCreate drops any tool whose file is absent and attaches a small shell
' icon. SortInstruments then strips the gaps and orders the result with LauncherComparer. Later,
' Launch starts either the tool itself or cmd.exe with the stored arguments, and it logs any start
' failure instead of raising it.
Imports System.IO

''' <summary>
''' Implements both interfaces, so an IProgramsLauncherIcon returned by the Get...Tools functions
''' can be cast to IProgramsLauncher and launched. All state except the icon is fixed at
''' construction.
''' </summary>
Public Class SystemToolLauncher
    Implements Interfaces.IProgramsLauncherIcon, Interfaces.IProgramsLauncher

    ''' <summary>
    ''' Private, so TryCreate is the only way to create an instance. This means every instance
    ''' refers to a path that existed when it was built. consoleMode later decides in Launch whether
    ''' path or cmd.exe is executed.
    ''' </summary>
    Private Sub New(name As String, description As String, path As String, args As String, consoleMode As Boolean)
        _name = name
        _description = description
        _path = path
        _args = args
        _consoleMode = consoleMode
    End Sub

#Region "IProgramsLauncher Members"

    Public ReadOnly Property Name As String Implements Interfaces.IProgramsLauncherIcon.Name
        Get
            Return _name
        End Get
    End Property

    ''' <summary>
    ''' The Try block catches every exception from the start call, so a missing or blocked tool
    ''' never reaches the caller as an exception.
    ''' </summary>
    Public Sub Launch() Implements Interfaces.IProgramsLauncher.Launch
        Try
            ' In console mode the stored path is not executed; cmd.exe is found through the normal
            ' search path and gets args such as "/k ping.exe", where /k keeps the window open
            ' after the command ends. For the "Command Prompt" entry, args is empty, so a bare
            ' prompt opens. Otherwise path itself starts with args; for example, taskschd.msc gets
            ' " /s".
            Process.Start(If(_consoleMode, "cmd.exe", _path), _args)
        Catch ex As Exception
            ' Formatting ex into the message embeds its full ToString text, stack trace included,
            ' so the inner details survive the wrapping. After logging, the exception is
            ' swallowed, so callers get no signal that the start failed.
            ErrorLogger.LogToEventLog(New Exception(String.Format("Error on starting {0} {1} : {2}", _path, _args, ex)))
        End Try
    End Sub

    Public ReadOnly Property Description As String Implements Interfaces.IProgramsLauncherIcon.Description
        Get
            Return _description
        End Get
    End Property

    ''' <summary>
    ''' The setter is private, and only TryCreate assigns it, right after construction. The value is
    ''' whatever IconExtractor.GetShellIcon returned for the tool's path.
    ''' </summary>
    Public Property Icon As System.Drawing.Icon Implements Interfaces.IProgramsLauncherIcon.Icon
        Get
            Return _icon
        End Get
        Private Set(value As System.Drawing.Icon)
            _icon = value
        End Set
    End Property

#End Region

#Region "Data"
    ''' <summary>
    ''' These five fields are assigned only in the constructor and stay unchanged for the life of
    ''' the instance.
    ''' </summary>
    Private ReadOnly _name As String
    Private ReadOnly _description As String
    Private ReadOnly _path As String
    Private ReadOnly _args As String
    Private ReadOnly _consoleMode As Boolean
    ''' <summary>
    ''' The only mutable field; it is written once through the private Icon setter.
    ''' </summary>
    Private _icon As System.Drawing.Icon
#End Region

    ''' <summary>
    ''' Returns only the tools whose files exist on this machine, so the result has at most 19
    ''' entries and often fewer. The order comes from LauncherComparer, not from the order written
    ''' below.
    ''' </summary>
    Public Shared Function GetSystemTools() As Interfaces.IProgramsLauncherIcon()
        ' Despite its name, windir holds the system directory, for example C:\Windows\System32,
        ' and most tools are looked up there.
        Dim windir = System.Environment.SystemDirectory
        ' Taking the parent of the System special folder turns C:\Windows\System32 into
        ' C:\Windows. Registry Editor and the Speech folder are looked up under this directory
        ' instead of under windir.
        Dim windowsDir = Directory.GetParent(Environment.GetFolderPath(Environment.SpecialFolder.System)).ToString()
        ' Each TryCreate leaves Nothing in its slot when the file is missing, so this array can
        ' contain gaps. The last two entries are in console mode: their path is only checked for
        ' existence and used for the icon, while cmd.exe does the running.
        Dim l_arInstruments() As Interfaces.IProgramsLauncherIcon = { _
                TryCreate(windir & "\perfmon.msc", Localizator.SG.Tr("Reliability and Perf. Monitor", 2429), "", Localizator.SG.Tr("Examines how programs you run affect your computer's performance, both in real" & vbNewLine & "time and by collecting log data for later analysis.", 2430), False), _
                TryCreate(windir & "\control.exe", Localizator.SG.Tr("Ease of Access Center", 2431), "/name Microsoft.EaseOfAccessCenter", Localizator.SG.Tr("Make your computer easier to use.", 2432), False), _
                TryCreate(windowsDir & "\Speech\Common\sapisvr.exe", Localizator.SG.Tr("Speech Recognition", 2433), "-SpeechUX", Localizator.SG.Tr("Speech Recognition allows you to control your computer by voice.", 2434), False), _
                TryCreate(windir & "\taskschd.msc", Localizator.SG.Tr("Task Scheduler", 2172), " /s", Localizator.SG.Tr("Schedule computer tasks to run automatically.", 2435), False), _
                TryCreate(windir & "\taskmgr.exe", Localizator.SG.Tr("Task Manager", 2171), "", Localizator.SG.Tr("Shows you the programs, processes, and services that are currently running on" & vbNewLine & "your computer.", 2436), False), _
                TryCreate(windowsDir & "\regedit.exe", Localizator.SG.Tr("Registry Editor", 2132), "", Localizator.SG.Tr("Registry Editor is an advanced tool for viewing and changing settings in your" & vbNewLine & "system registry.", 2437), False), _
                TryCreate(windir & "\dxdiag.exe", Localizator.SG.Tr("DirectX Diagnostic Tool", 2438), "", Localizator.SG.Tr("The Microsoft DirectX Diagnostic Tool enables you to test sound and graphics" & vbNewLine & "output and Microsoft DirectPlay service providers.", 2439), False), _
                TryCreate(windir & "\msconfig.exe", Localizator.SG.Tr("System Configuration Utility", 2440), "", Localizator.SG.Tr("System Configuration Utility automates the routine troubleshooting steps that" & vbNewLine & "Microsoft Product Support Services technicians use when diagnosing Windows" & vbNewLine & "configuration issues.", 2441), False), _
                TryCreate(windir & "\sysedit.exe", Localizator.SG.Tr("System Configuration Editor", 2442), "", Localizator.SG.Tr("Edits AUTOEXEC.BAT, CONFIG.SYS, WIN.INI, SYSTEM.INI.", 2443), False), _
                TryCreate(windir & "\wercon.exe", Localizator.SG.Tr("Problem Reports and Solutions", 2444), "", Localizator.SG.Tr("Check online for solutions to software problems, choose reporting settings, and" & vbNewLine & "see problem reports for your computer.", 2445), False), _
                TryCreate(windir & "\devmgmt.msc", Localizator.SG.Tr("Device Manager", 1913), "", Localizator.SG.Tr("You can use Device Manager to view a list of hardware devices installed on your" & vbNewLine & "computer and set properties for each device.", 2446), False), _
                TryCreate(windir & "\compmgmt.msc", Localizator.SG.Tr("Computer Management", 1903), "", Localizator.SG.Tr("Computer management and related system tools.", 2447), False), _
                TryCreate(windir & "\services.msc", Localizator.SG.Tr("Services", 1099), "", Localizator.SG.Tr("Starts, stops, and configures Windows services.", 2448), False), _
                TryCreate(windir & "\msinfo32.exe", Localizator.SG.Tr("System Information", 1481), "", Localizator.SG.Tr("Shows details about your computer's hardware configuration, computer components," & vbNewLine & "and software, including drivers.", 2449), False), _
                TryCreate(windir & "\MdSched.exe", Localizator.SG.Tr("Memory Diagnostics Tool", 2450), "", Localizator.SG.Tr("Check your computer for memory problems.", 2451), False), _
                TryCreate(windir & "\msdt.exe", Localizator.SG.Tr("Support Diagnostic Tool", 2452), "", Localizator.SG.Tr("Checks your computer.", 2453), False), _
                TryCreate(windir & "\OptionalFeatures.exe", Localizator.SG.Tr("Windows Features", 2454), "", Localizator.SG.Tr("Turn Windows features on or off.", 2455), False), _
                TryCreate(windir & "\cmd.exe", Localizator.SG.Tr("Command Prompt", 2456), "", "", True), _
                TryCreate(windir & "\systeminfo.exe", "System Info", "/k systeminfo.exe", "", True)}
        ' SortInstruments removes the Nothing slots, so callers receive only real launchers.
        Return SortInstruments(l_arInstruments)
    End Function
    ''' <summary>
    ''' Returns all utility 
    ''' </summary>
    ''' <returns>Instruments that are gathered for System and Security</returns>
    Public Shared Function GetSecurityTools() As Interfaces.IProgramsLauncherIcon()
        ' As in GetSystemTools, windir is the system directory. Only Windows Defender is looked up
        ' under Program Files.
        Dim windir = System.Environment.SystemDirectory
        ' For a 32-bit process on 64-bit Windows, SpecialFolder.ProgramFiles gives the x86 Program
        ' Files folder, which decides where MsAsCui.exe is searched for.
        Dim progfiles = Environment.GetFolderPath(Environment.SpecialFolder.ProgramFiles)
        ' Every security entry runs in GUI mode with no arguments, so Launch starts the .exe or
        ' .msc path directly.
        Dim l_arInstruments() As Interfaces.IProgramsLauncherIcon = {
            TryCreate(progfiles & "\Windows Defender\MsAsCui.exe", Localizator.SG.Tr("Windows Defender", 2457), "", Localizator.SG.Tr("Helps to protect the computer from spyware and other potentially unwanted software.", 2458), False), _
            TryCreate(windir & "\mrt.exe", Localizator.SG.Tr("Malicious Software Removal Tool", 2459), "", Localizator.SG.Tr("This tool scans for and automatically removes prevalent malicious software.", 2460), False), _
            TryCreate(windir & "\credwiz.exe", Localizator.SG.Tr("Stored User Names and Passwords", 2461), "", Localizator.SG.Tr("Back up or restore your Stored User Names and Passwords.", 2462), False), _
            TryCreate(windir & "\rstrui.exe", Localizator.SG.Tr("System Restore", 1055), "", Localizator.SG.Tr("Restore system to a chosen restore point.", 1376), False), _
            TryCreate(windir & "\sdclt.exe", Localizator.SG.Tr("Backup Status and Configuration", 2463), "", Localizator.SG.Tr("Configures backup and shows the status of the last backup.", 2464), False), _
            TryCreate(windir & "\syskey.exe", Localizator.SG.Tr("Securing Account Database", 2465), "", Localizator.SG.Tr("This tool will allow you to configure the Accounts Database to enable additional" & vbNewLine & "encryption, further protecting the database from compromise.", 2466), False), _
            TryCreate(windir & "\secpol.msc", Localizator.SG.Tr("Local Security Settings", 2467), "", Localizator.SG.Tr("The Security Settings Extension extends the Group Policy snap-in and helps" & vbNewLine & "you define security policies for computers in your domain.", 2468), False), _
            TryCreate(windir & "\rekeywiz.exe", Localizator.SG.Tr("Encrypting File System", 2469), "", Localizator.SG.Tr("Encrypting File System (EFS) is a feature of Windows that allows you to store" & vbNewLine & "folders and files on your hard disk in an encrypted format.", 2470), False), _
            TryCreate(windir & "\certmgr.msc", Localizator.SG.Tr("Certificates", 2471), "", Localizator.SG.Tr("The Certificates snap-in allows you to browse the contents of the certificate" & vbNewLine & "stores for yourself, a service, or a computer.", 2472), False), _
            TryCreate(windir & "\gpedit.msc", Localizator.SG.Tr("Group Policy", 2005), "", Localizator.SG.Tr("This snap-in allows you to edit Group Policy Objects which can be linked to a" & vbNewLine & "Site, Domain, or Organizational Unit in the Active Directory or stored on a computer.", 2473), False), _
            TryCreate(windir & "\lusrmgr.msc", Localizator.SG.Tr("Local Users and Groups", 2082), "", Localizator.SG.Tr("Manages Local Users and Groups.", 2474), False), _
            TryCreate(windir & "\rsop.msc", Localizator.SG.Tr("Resultant Set of Policy", 2475), "", Localizator.SG.Tr("This snap-in allows you to view the Resultant Set of Policy for a user on a machine." & vbNewLine & "The snap-in can be used to view policy that has been applied as well as predict" & vbNewLine & "what policy would be applied to a user on a machine.", 2476), False), _
            TryCreate(windir & "\eventvwr.msc", Localizator.SG.Tr("Event Viewer", 1999), "", Localizator.SG.Tr("With Event Viewer, users can monitor events recorded in the Application, Security" & vbNewLine & ", and System logs.", 2477), False)}
        Return SortInstruments(l_arInstruments)
    End Function

    ''' <summary>
    ''' Mixes GUI tools with command-line tools. A command-line entry is listed only if its
    ''' executable exists in the system directory, even though cmd.exe runs it.
    ''' </summary>
    Public Shared Function GetDiskTools() As Interfaces.IProgramsLauncherIcon()
        Dim windir = System.Environment.SystemDirectory
        ' The console entries pass "/k" plus a command line, so output such as chkdsk results
        ' stays visible in the cmd window. Windows Easy Transfer is looked up one folder deeper,
        ' under migwiz. The FAT To NTFS description and the Icacls name are plain literals and do
        ' not go through Localizator.SG.Tr like the others.
        Dim l_arInstruments() As Interfaces.IProgramsLauncherIcon = {
            TryCreate(windir & "\dfrgui.exe", Localizator.SG.Tr("Disk Defragmenter", 1982), "", Localizator.SG.Tr("Defragments your disks so that your computer runs faster and more efficiently.", 2478), False), _
             TryCreate(windir & "\diskmgmt.msc", Localizator.SG.Tr("Disk Management", 2479), "", Localizator.SG.Tr("Disk Management is a system utility for managing hard disks and the volumes or" & vbNewLine & "partitions that they contain.", 2480), False), _
                        TryCreate(windir & "\cleanmgr.exe", Localizator.SG.Tr("Disk Cleanup", 2481), "", Localizator.SG.Tr("Enables you to clear your disk of unnecessary files.", 2482), False), _
                        TryCreate(windir & "\chkdsk.exe", Localizator.SG.Tr("Disk Check", 2483), "/k chkdsk.exe", "", True), _
            TryCreate(windir & "\diskpart.exe", Localizator.SG.Tr("DiskPart", 2484), "/k diskpart.exe", "", True), _
            TryCreate(windir & "\migwiz\migwiz.exe", Localizator.SG.Tr("Windows Easy Transfer", 2485), "", Localizator.SG.Tr("Migrates files and settings from one computer to another.", 2486), False), _
                       TryCreate(windir & "\sfc.exe", Localizator.SG.Tr("Windows File Protection", 2487), "/k sfc.exe/scannow", "", True), _
            TryCreate(windir & "\sigverif.exe", Localizator.SG.Tr("File Signature Verification", 2488), "", Localizator.SG.Tr("Using File Signature Verification, you can identify unsigned files on" & vbNewLine & "your computer and view the information about them.", 2489), False), _
            TryCreate(windir & "\convert.exe", Localizator.SG.Tr("FAT To NTFS Converter", 2490), "/k convert.exe/?", "Converts your FAT partitions into NTFS preserving all folders and files", True), _
            TryCreate(windir & "\Icacls.exe", "Icacls", "/k Icacls.exe", "", True), _
            TryCreate(windir & "\fc.exe", Localizator.SG.Tr("File Compare", 2491), "/k fc.exe/?", "", True), _
            TryCreate(windir & "\makecab.exe", Localizator.SG.Tr("Make Cab File", 2492), "/k makecab.exe", "", True)}

        ' Missing tools are dropped here, so the disk list can come back shorter than the twelve
        ' candidates above, or empty.
        Return SortInstruments(l_arInstruments)
    End Function

    ''' <summary>
    ''' Follows the same pattern as the other Get...Tools functions, with GUI entries first and then
    ''' command-line tools that open in cmd.exe.
    ''' </summary>
    Public Shared Function GetNetworkTools() As Interfaces.IProgramsLauncherIcon()
        Dim windir = System.Environment.SystemDirectory
        ' Calling ToString with a culture on a String returns the same text, so progfiles is
        ' simply the Program Files path. It is used for Internet Explorer and Windows
        ' Collaboration.
        Dim progfiles = Environment.GetFolderPath(Environment.SpecialFolder.ProgramFiles).ToString(System.Globalization.CultureInfo.InvariantCulture)
        ' The Internet Explorer entry passes -extoff to start the browser without add-ons. Every
        ' entry from ping onward is in console mode and uses a literal name, so those names do not
        ' go through Localizator.SG.Tr.
        Dim l_arInstruments() As Interfaces.IProgramsLauncherIcon = {
            TryCreate(progfiles & "\Internet Explorer\iexplore.exe", Localizator.SG.Tr("Internet Explorer (Safe Mode)", 2493), "-extoff", Localizator.SG.Tr("Start Internet Explorer without ActiveX controls or browser extensions.", 2494), False), _
            TryCreate(windir & "\msra.exe", Localizator.SG.Tr("Windows Remote Assistance", 2495), "", Localizator.SG.Tr("Invite a friend or technical support person to connect to your computer and help" & vbNewLine & "you, or offer to help someone else.", 2496), False), _
              TryCreate(windir & "\mobsync.exe", Localizator.SG.Tr("Sync Center", 2497), "", Localizator.SG.Tr("Sync information between your computer and other computers, devices, and network folders.", 2498), False), _
            TryCreate(windir & "\shrpubw.exe", Localizator.SG.Tr("Create Shared Folder", 2499), "", Localizator.SG.Tr("Helps you share a computer folder so that it can be accessed" & vbNewLine & "by people on other computers in your network.", 2500), False), _
            TryCreate(windir & "\mstsc.exe", Localizator.SG.Tr("Remote Desktop Connection", 2501), "", Localizator.SG.Tr("Use your computer to connect to a computer that is located elsewhere and run" & vbNewLine & "programs or access files.", 2502), False), _
            TryCreate(progfiles & "\Windows Collaboration\WinCollab.exe", Localizator.SG.Tr("Windows Meeting Space", 2503), "", Localizator.SG.Tr("Share files, a program, or your desktop--any time, anywhere.", 2504), False), _
            TryCreate(windir & "\wuapp.exe", Localizator.SG.Tr("Windows Update", 1106), "", Localizator.SG.Tr("Delivers software updates and drivers, and provides automatic updating options.", 2505), False), _
            TryCreate(windir & "\fsmgmt.msc", Localizator.SG.Tr("Shared Folders", 2157), "", Localizator.SG.Tr("Displays shared folders, current sessions, and open files.", 2506), False), _
            TryCreate(windir & "\p2phost.exe", Localizator.SG.Tr("People Near Me", 2507), "", Localizator.SG.Tr("View the peoples near this PC.", 2508), False), _
            TryCreate(windir & "\ping.exe", "ping", "/k ping.exe", "", True), _
            TryCreate(windir & "\route.exe", "Route", "/k route.exe", "", True), _
            TryCreate(windir & "\nslookup.exe", "nslookup", "/k nslookup.exe", "", True), _
            TryCreate(windir & "\Finger.exe", "finger", "/k finger.exe", "", True), _
            TryCreate(windir & "\netstat.exe", "Netstat", "/k netstat.exe/?", "", True), _
            TryCreate(windir & "\at.exe", "At", "/k at.exe/?", "", True), _
            TryCreate(windir & "\net.exe", "Net", "/k net.exe", "", True)}
        Return SortInstruments(l_arInstruments)
    End Function
    ''' <summary>
    ''' Accessories
    ''' </summary>
    Public Shared Function GetAccessoryTools() As Interfaces.IProgramsLauncherIcon()
        ' As elsewhere, windir is the system directory. Most accessories are looked up there.
        Dim windir = System.Environment.SystemDirectory
        ' progfiles is used only for the DVD Maker and Photo Gallery entries, which live in their
        ' own subfolders under Program Files.
        Dim progfiles = Environment.GetFolderPath(Environment.SpecialFolder.ProgramFiles).ToString(System.Globalization.CultureInfo.InvariantCulture)
        ' Every accessory entry is in GUI mode with empty arguments, so Launch starts each path
        ' directly.
        Dim l_arInstruments() As Interfaces.IProgramsLauncherIcon = {
            TryCreate(windir & "\SnippingTool.exe", Localizator.SG.Tr("Snipping Tool", 2513), "", Localizator.SG.Tr("Capture a portion of your screen so you can save, annotate, or share the image.", 2514), False), _
                       TryCreate(windir & "\DpiScaling.exe", Localizator.SG.Tr("DPI Scaling", 2515), "", Localizator.SG.Tr("Makes the text on your screen larger or smaller", 2516), False), _
                       TryCreate(progfiles & "\Movie Maker\DVDMaker.exe", Localizator.SG.Tr("Windows DVD Maker", 2517), "", Localizator.SG.Tr("Burn pictures and video to DVD.", 2518), False), _
                       TryCreate(progfiles & "\Windows Photo Gallery\WindowsPhotoGallery.exe", Localizator.SG.Tr("Windows Photo Gallery", 2519), "", Localizator.SG.Tr("View, edit, organize, and share your photos and videos.", 2520), False), _
        TryCreate(windir & "\mspaint.exe", Localizator.SG.Tr("Paint", 2521), "", Localizator.SG.Tr("Creates and edits drawings, and displays and edits scanned photos.", 2522), False), _
                       TryCreate(windir & "\calc.exe", Localizator.SG.Tr("Calculator", 2523), "", Localizator.SG.Tr("Performs basic arithmetic tasks with an on-screen calculator.", 2524), False), _
                         TryCreate(windir & "\magnify.exe", Localizator.SG.Tr("Magnifier", 2525), "", Localizator.SG.Tr("Enlarges selected text and other on-screen items for easier viewing.", 2526), False), _
            TryCreate(windir & "\SoundRecorder.exe", Localizator.SG.Tr("Sound Recorder", 2527), "", Localizator.SG.Tr("Record sound and save it on your computer.", 2528), False), _
            TryCreate(windir & "\osk.exe", Localizator.SG.Tr("On-Screen Keyboard", 2529), "", Localizator.SG.Tr("Displays a keyboard that is controlled by a mouse or switch input device.", 2530), False), _
            TryCreate(windir & "\narrator.exe", Localizator.SG.Tr("Narrator", 2531), "", Localizator.SG.Tr("Reads on-screen text, dialog boxes, menus, and buttons aloud if speakers or a" & vbNewLine & "sound output device is installed.", 2532), False), _
            TryCreate(windir & "\eudcedit.exe", Localizator.SG.Tr("Private Character Editor", 2098), "", Localizator.SG.Tr("Creates your own characters, which you can then insert into documents by using Character Map.", 2533), False), _
            TryCreate(windir & "\charmap.exe", Localizator.SG.Tr("Character Map", 2534), "", Localizator.SG.Tr("Selects special characters and copies them to your document.", 2535), False), _
            TryCreate(windir & "\iexpress.exe", Localizator.SG.Tr("Create self-extracting package", 2536), "", Localizator.SG.Tr("Helps you create a self-extracting/self-installing package.", 2537), False), _
            TryCreate(windir & "\wmimgmt.msc", Localizator.SG.Tr("Windows Management Infrastructure", 2538), "", Localizator.SG.Tr("Allows configuration and control of the Windows Management Instrumentation service.", 2539), False), _
            TryCreate(windir & "\odbcad32.exe", Localizator.SG.Tr("ODBC Data Source Administrator", 2540), "", Localizator.SG.Tr("Adds, deletes, or sets up data sources with user data source names.", 2541), False), _
            TryCreate(windir & "\wscript.exe", Localizator.SG.Tr("Windows Script Host Settings", 2542), "", Localizator.SG.Tr("Set global properties for all scripts that are run with the Windows-based script host.", 2543), False)}

        ' As in the other categories, absent tools are removed here and the rest are ordered by
        ' LauncherComparer.
        Return SortInstruments(l_arInstruments)
    End Function


    ''' <summary>
    ''' This is the only way to create a SystemToolLauncher. It returns Nothing instead of throwing
    ''' when the tool is absent, so any direct caller must handle Nothing.
    ''' </summary>
    Public Shared Function TryCreate(path As String, name As String, args As String, description As String, consoleMode As Boolean) As Interfaces.IProgramsLauncherIcon
        ' File.Exists returns False, rather than throwing, for a null, empty or malformed path or
        ' one the process cannot access. Any such entry is silently left out of the lists.
        If Not File.Exists(path) Then
            Return Nothing
        End If
        ' The constructor takes name before description and path, while TryCreate takes path first
        ' and args before description. Keep the argument order straight when adding parameters to
        ' either one.
        Dim launcher = New SystemToolLauncher(name, description, path, args, consoleMode)

        ' Default icon
        launcher.Icon = IconExtractor.GetShellIcon(path, IconExtractor.IconSize.SmallIcon, Nothing)

        Return launcher
    End Function
    ''' <summary>
    ''' Turns a possibly gappy candidate array into the final list: it skips the Nothing slots left
    ''' by TryCreate, then sorts what remains.
    ''' </summary>
    Private Shared Function SortInstruments(ar As Interfaces.IProgramsLauncherIcon()) As Interfaces.IProgramsLauncherIcon()
        Dim l_lst = New List(Of Interfaces.IProgramsLauncherIcon)
        For Each l_el In ar
            ' Filtering first keeps Nothing entries away from LauncherComparer and out of the
            ' returned array.
            If Not l_el Is Nothing Then l_lst.Add(l_el)
        Next
        ' LauncherComparer alone decides the order. List.Sort is not a stable sort, so entries the
        ' comparer treats as equal may come out in any relative order.
        l_lst.Sort(New LauncherComparer)
        ' Returns a new array that has no Nothing elements. If none of the tools exist, the array
        ' is empty rather than Nothing.
        Return l_lst.ToArray
    End Function

End Class
