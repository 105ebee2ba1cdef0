' Provides on/off settings backed by named values under the current user's registry hive, two
' launchers, and a module of shell icon helpers. Every boolean tweak class follows the same
' pattern: it assigns the inherited _baseKey to CurrentUser on each get and set, then passes a
' fixed key path and value name to RegistryFlagHelper. The launchers either open a file picker and
' start the chosen file, or ask the WMI SystemRestore class for a restore point and record the
' time on success. The IconExtractor module wraps Win32 icon calls, turns the native handles into
' managed Bitmap and Icon objects, and splits "path,index" icon strings.
Imports System.Runtime.InteropServices
Imports System.Collections.Generic
Imports Microsoft.Win32.Registry
Imports Interfaces
Imports System.Drawing
Imports System.Reflection

''' <summary>
''' Toggles the ShellState value under the Explorer key; it is the only tweak class here whose
''' Description returns localized text rather than Nothing.
''' </summary>
Public Class UserRegistryTweak
    Inherits RegistryTweakBase
    Implements IBooleanTweaker

    Public ReadOnly Property Caption() As String Implements IBooleanTweaker.Name
        Get
            Return Localizator.SG.Tr("Double-click an item in folders", 2261)
        End Get
    End Property

    Public ReadOnly Property Description() As String Implements IBooleanTweaker.Description
        Get
            Return Localizator.SG.Tr("Menu only / double-click activates item in folders", 2262)
        End Get
    End Property

    Public Property Enabled() As Boolean Implements IBooleanTweaker.Value
        Get
            ' _baseKey is reassigned on every access instead of once, so each read and write
            ' starts from the current user's hive whatever value the field held before.
            _baseKey = CurrentUser
            Return RegistryFlagHelper.IsFlagSet("Software\Microsoft\Windows\CurrentVersion\Explorer", "ShellState")
        End Get
        Set(ByVal Value As Boolean)
            _baseKey = CurrentUser
            RegistryFlagHelper.SetFlag("Software\Microsoft\Windows\CurrentVersion\Explorer", "ShellState", Value)
        End Set
    End Property
End Class

''' <summary>
''' Toggles Play_Background_Sounds under Internet Explorer\Main. Details returns Nothing, so any
''' code that shows the description has to handle a null string.
''' </summary>
Public Class UserRegistryToggle
    Inherits RegistryTweakBase
    Implements IBooleanTweaker

    Public ReadOnly Property Caption() As String Implements IBooleanTweaker.Name
        Get
            Return Localizator.SG.Tr("Training", 2263)
        End Get
    End Property

    Public ReadOnly Property Details() As String Implements IBooleanTweaker.Description
        Get
            Return Nothing
        End Get
    End Property

    Public Property Enabled() As Boolean Implements IBooleanTweaker.Value
        Get
            _baseKey = CurrentUser
            Return RegistryFlagHelper.IsFlagSet("Software\Microsoft\Internet Explorer\Main", "Play_Background_Sounds")
        End Get
        Set(ByVal Value As Boolean)
            _baseKey = CurrentUser
            RegistryFlagHelper.SetFlag("Software\Microsoft\Internet Explorer\Main", "Play_Background_Sounds", Value)
        End Set
    End Property
End Class

''' <summary>
''' Carries the VistaOnly attribute and toggles WindowArrangementActive under Control Panel\Desktop
''' in the current user's hive.
''' </summary>
<VistaOnly()> _
Public Class VistaOnlyRegistryTweak
    Inherits RegistryTweakBase
    Implements IBooleanTweaker

    Public ReadOnly Property Caption() As String Implements IBooleanTweaker.Name
        Get
            Return Localizator.SG.Tr("Snap", 2264)
        End Get
    End Property

    Public ReadOnly Property Details() As String Implements IBooleanTweaker.Description
        Get
            Return Nothing
        End Get
    End Property

    Public Property Enabled() As Boolean Implements IBooleanTweaker.Value
        Get
            _baseKey = CurrentUser
            Return RegistryFlagHelper.IsFlagSet("Control Panel\Desktop", "WindowArrangementActive")
        End Get
        Set(ByVal Value As Boolean)
            _baseKey = CurrentUser
            RegistryFlagHelper.SetFlag("Control Panel\Desktop", "WindowArrangementActive", Value)
        End Set
    End Property
End Class

''' <summary>
''' Toggles the AutoEndTasks value under Control Panel\Desktop, following the same
''' reset-then-delegate pattern as the other tweaks.
''' </summary>
Public Class UserRegistryOptionTweak
    Inherits RegistryTweakBase
    Implements IBooleanTweaker

    Public ReadOnly Property Caption() As String Implements IBooleanTweaker.Name
        Get
            Return Localizator.SG.Tr("AutoEndTasks", 2055)
        End Get
    End Property

    Public ReadOnly Property Details() As String Implements IBooleanTweaker.Description
        Get
            Return Nothing
        End Get
    End Property

    Public Property Enabled() As Boolean Implements IBooleanTweaker.Value
        Get
            _baseKey = CurrentUser
            Return RegistryFlagHelper.IsFlagSet("Control Panel\Desktop", "AutoEndTasks")
        End Get
        Set(ByVal Value As Boolean)
            _baseKey = CurrentUser
            RegistryFlagHelper.SetFlag("Control Panel\Desktop", "AutoEndTasks", Value)
        End Set
    End Property
End Class

''' <summary>
''' Toggles ListviewAlphaSelect under the per-user Explorer key.
''' </summary>
Public Class UserRegistryFlagTweak
    Inherits RegistryTweakBase
    Implements IBooleanTweaker

    Public ReadOnly Property Caption() As String Implements IBooleanTweaker.Name
        Get
            Return Localizator.SG.Tr("Cut moved files", 2265)
        End Get
    End Property

    Public ReadOnly Property Details() As String Implements IBooleanTweaker.Description
        Get
            Return Nothing
        End Get
    End Property

    Public Property Enabled() As Boolean Implements IBooleanTweaker.Value
        Get
            _baseKey = CurrentUser
            Return RegistryFlagHelper.IsFlagSet("Software\Microsoft\Windows\CurrentVersion\Explorer", "ListviewAlphaSelect")
        End Get
        Set(ByVal Value As Boolean)
            _baseKey = CurrentUser
            RegistryFlagHelper.SetFlag("Software\Microsoft\Windows\CurrentVersion\Explorer", "ListviewAlphaSelect", Value)
        End Set
    End Property
End Class

''' <summary>
''' Toggles VerboseStatus under the per-user Policies\System key.
''' </summary>
Public Class UserRegistrySwitchTweak
    Inherits RegistryTweakBase
    Implements IBooleanTweaker

    Public ReadOnly Property Caption() As String Implements IBooleanTweaker.Name
        Get
            Return Localizator.SG.Tr("Verbose status", 2266)
        End Get
    End Property

    Public ReadOnly Property Details() As String Implements IBooleanTweaker.Description
        Get
            Return Nothing
        End Get
    End Property

    Public Property Enabled() As Boolean Implements IBooleanTweaker.Value
        Get
            _baseKey = CurrentUser
            Return RegistryFlagHelper.IsFlagSet("Software\Microsoft\Windows\CurrentVersion\Policies\System", "VerboseStatus")
        End Get
        Set(ByVal Value As Boolean)
            _baseKey = CurrentUser
            RegistryFlagHelper.SetFlag("Software\Microsoft\Windows\CurrentVersion\Policies\System", "VerboseStatus", Value)
        End Set
    End Property
End Class

''' <summary>
''' Toggles HideMyDocuments under the per-user Explorer key.
''' </summary>
Public Class UserRegistryBoolTweak
    Inherits RegistryTweakBase
    Implements IBooleanTweaker

    Public ReadOnly Property Caption() As String Implements IBooleanTweaker.Name
        Get
            Return Localizator.SG.Tr("Clear ""My Documents""", 2267)
        End Get
    End Property

    Public ReadOnly Property Details() As String Implements IBooleanTweaker.Description
        Get
            Return Nothing
        End Get
    End Property

    Public Property Enabled() As Boolean Implements IBooleanTweaker.Value
        Get
            _baseKey = CurrentUser
            Return RegistryFlagHelper.IsFlagSet("Software\Microsoft\Windows\CurrentVersion\Explorer", "HideMyDocuments")
        End Get
        Set(ByVal Value As Boolean)
            _baseKey = CurrentUser
            RegistryFlagHelper.SetFlag("Software\Microsoft\Windows\CurrentVersion\Explorer", "HideMyDocuments", Value)
        End Set
    End Property
End Class

''' <summary>
''' The constructor stores a starting folder and a program name. Launch asks for confirmation, lets
''' the user pick an existing file from that folder, and starts it.
''' </summary>
Public Class FileDialogLauncher
    Implements IProgramsLauncher
    Public Sub New(ByVal sSystemPath As String, ByVal Program As String)
        m_sSystemPath = sSystemPath
        m_Program = Program
    End Sub
    Public ReadOnly Property Caption() As String Implements IProgramsLauncher.Name
        Get
            Return Localizator.SG.Tr("Found New Hardware", 2246)
        End Get
    End Property

    Private m_sSystemPath As String
    Private m_Program As String
    Public Sub Launch() Implements IProgramsLauncher.Launch
        Try
            ' Any answer other than Yes ends the launch quietly: no dialog opens and no exception
            ' is raised.
            If Utils.MessageDialogs.ShowQuestion("1025") <> Windows.Forms.DialogResult.Yes Then Exit Sub
            Dim ofdExe As Windows.Forms.OpenFileDialog = New Windows.Forms.OpenFileDialog
            ofdExe.CheckFileExists = True
            ' The localized text is a format string with m_Program as {0}. The result must remain
            ' pipe-separated description/pattern pairs; the default gives two pairs, "Programs
            ' (*.exe)" to "*.exe" and "*.*" to "*.*".
            ofdExe.Filter = String.Format(Localizator.SG.Tr("Programs (*.exe)|*.exe|*.*|*.*", 2247), m_Program)
            ofdExe.InitialDirectory = m_sSystemPath
            If ofdExe.ShowDialog() = Windows.Forms.DialogResult.OK Then
                Dim sProgramPath As String = ofdExe.FileName
                ' CheckFileExists only checks when the file is picked. This second check runs just
                ' before start and turns a missing file into a localized message that contains the
                ' path.
                If Not System.IO.File.Exists(sProgramPath) Then _
                 Throw New System.Exception(String.Format(Localizator.SG.Tr("System cannot find the file ""{0}""", 2248), sProgramPath))
                ' Process.Start with a bare path opens it through the shell, so a non-executable
                ' file opens in its associated program.
                Process.Start(sProgramPath)
            End If
        Catch ex As Exception
            ' Every failure, including the not-found exception above, is rethrown as a plain
            ' Exception whose message is the localized prefix followed by the original message;
            ' the original exception is not attached as the inner exception.
            Throw New System.Exception(Localizator.SG.Tr("Failed to launch Create Shortcut Wizard:", 2249) & ex.Message)
        End Try
    End Sub

    Public ReadOnly Property Description() As String Implements Interfaces.IProgramsLauncher.Description
        Get
            Return Localizator.SG.Tr("Specifies paths to search for a driver when a piece of hardware is added and Windows XP cannot locate a driver", 2250)
        End Get
    End Property
End Class

''' <summary>
''' Launch binds to the WMI SystemRestore class, asks it to create a restore point named after the
''' constructor argument, and on success stores the current time under RestorePointKey.
''' </summary>
<WaitFormUser("Creating system restore point...")> _
Public Class SystemRestorePointLauncher
    Implements IProgramsLauncher

    Public Sub New(ByVal PointName As String)
        m_PointName = PointName
    End Sub

    ''' <summary>
    ''' Public so that other code reads the timestamp from the same settings name that Launch
    ''' writes.
    ''' </summary>
    Public Const RestorePointKey As String = "LastRestorePoint"

    Private ReadOnly m_PointName As String

    Public ReadOnly Property Caption() As String Implements IProgramsLauncher.Name
        Get
            Return Localizator.SG.Tr("Create restore point", 2269)
        End Get
    End Property

    Public Sub Launch() Implements IProgramsLauncher.Launch
        Dim res As String
        Try
            ' GetObject with a winmgmts moniker returns a late-bound COM object, so the
            ' CreateRestorePoint call below is resolved at run time.
            Dim restoreService As Object = GetObject("winmgmts:\\.\root\default:SystemRestore")
            ' The description is m_PointName with a fixed prefix. The Object result is converted
            ' to String so it can be compared with "0" below.
            res = restoreService.CreateRestorePoint("CANCELLED_BY_USER:" + m_PointName, 0, 100)
        Catch
            ' Any failure to bind or call, including COM errors, becomes this exception. Because
            ' this path always throws, the check below only ever sees a value the call actually
            ' returned.
            Throw New ApplicationException(Localizator.SG.Tr("It is not possible access to the system restore service.", 2271))
        End Try

        ' Only a result that converts to the text "0" counts as success; any other code raises the
        ' failure message.
        If res <> "0" Then _
          Throw New ApplicationException(Localizator.SG.Tr("Failed to create a new system restore point.", 2271))
        ' The timestamp is written only after a successful call, so a failed attempt leaves the
        ' previous value in place.
        Utils.RegistrySettings.SetValue(RestorePointKey, DateTime.Now)
    End Sub

    Public ReadOnly Property Description() As String Implements Interfaces.IProgramsLauncher.Description
        Get
            Return "SystemRestore"
        End Get
    End Property
End Class

Public Module IconExtractor

    ''' <summary>
    ''' Takes the handle as a 32-bit Integer, so callers pass IntPtr handles through ToInt32.
    ''' </summary>
    Public Declare Function DestroyIcon Lib "user32.dll" (ByVal hIcon As Integer) As Integer

    Private Declare Function ExtractIcon Lib "shell32.dll" Alias "ExtractIconA" (ByVal Applicationinst As IntPtr, _
                                 ByVal IconName As String, ByVal iconindex As Integer) As IntPtr

    Private Declare Function ExtractIconEx Lib "shell32.dll" Alias "ExtractIconExA" (ByVal lpszFile As String, ByVal nIconIndex As Integer, ByRef phiconLarge As Integer, ByRef phiconSmall As Integer, ByVal nIcons As Integer) As Integer

    Public Declare Unicode Function ExtractIconIndex Lib "shell32.dll" Alias "#62" (ByVal pidl As IntPtr, _
   ByVal pszText As System.Text.StringBuilder, _
   ByVal cchMax As Integer, _
   ByRef dwAttr As Integer) As Integer

    Private Declare Auto Function SHGetFileInfo Lib "shell32" (ByVal pszPath As String, ByVal dwFileAttributes As Integer, ByRef psfi As ShellFileInfo, ByVal cbFileInfo As Integer, ByVal uFlagsn As ShellIconFlags) As Integer

    Public Function LoadBitmap(ByVal FileName As String, ByVal iconindex As Integer) As Bitmap
        Try
            ' The first module of the running assembly supplies the instance handle that
            ' ExtractIcon requires as its first argument.
            Dim hLibrary As Reflection.Module = Reflection.Assembly.GetExecutingAssembly().GetModules()(0)
            Dim hInstance As IntPtr = Marshal.GetHINSTANCE(hLibrary)
            ' ExtractIconA is the ANSI entry point, so FileName is marshalled as ANSI text.
            Dim iconHandle As IntPtr = ExtractIcon(hInstance, FileName, iconindex)
            ' FromHicon builds a separate managed bitmap, which lets the native handle be
            ' destroyed on the next line. A zero handle makes FromHicon throw, and the catch then
            ' returns Nothing.
            Dim img As Bitmap = Bitmap.FromHicon(iconHandle)
            DestroyIcon(iconHandle.ToInt32)
            Return img
        Catch
        End Try
        Return Nothing
    End Function

    Public Function LoadIcon(ByVal FileName As String, ByVal iconindex As Integer) As Icon
        Try
            Dim hLibrary As Reflection.Module = Reflection.Assembly.GetExecutingAssembly().GetModules()(0)
            Dim hInstance As IntPtr = Marshal.GetHINSTANCE(hLibrary)
            Dim iconHandle As IntPtr = ExtractIcon(hInstance, FileName, iconindex)
            ' ExtractIcon returns 0 when the file has no icon at that index and 1 when the file is
            ' not a valid icon source; neither is a usable handle.
            If iconHandle.ToInt32 = 0 Then Return Nothing
            If iconHandle.ToInt32 = 1 Then Return Nothing
            ' The handle is not destroyed here, because the returned Icon is built directly on it
            ' and needs it while the Icon is in use.
            Return Icon.FromHandle(iconHandle)
        Catch
        End Try
        Return Nothing

    End Function

    ''' <summary>Retrieves the icon associated with the specified file path.</summary>
    ''' <param name="path">The path of the file.</param>
    ''' <param name="icon_size">Can be set to Large or Small.</param>
    ''' <param name="save_icon_as">The icon is saved to this file if the parameter is not empty.</param>
    Public Function GetShellIcon(ByVal path As String, ByVal icon_size As IconSize, ByVal save_icon_as As String) As Icon
        Try
            ' The Boolean argument is never read; it exists only because a structure constructor
            ' in VB needs a parameter, and the constructor just clears every field.
            Dim shell_icon_info As New ShellFileInfo(True)
            Dim shell_icon_info_size As Integer = Marshal.SizeOf(shell_icon_info)
            ' Icon (256) Or UseFileAttributes (16) gives 272. Adding icon_size then adds 0 for
            ' LargeIcon or 1 for SmallIcon, giving 272 or 273.
            Dim flags As ShellIconFlags = ShellIconFlags.Icon Or ShellIconFlags.UseFileAttributes
            flags += icon_size
            ' With UseFileAttributes the shell works from the name and the attributes passed
            ' instead of opening the file, so the path need not exist. The return value is
            ' ignored; if no handle is filled in, Icon.FromHandle on a zero handle throws and the
            ' function returns Nothing.
            SHGetFileInfo(path, 256, shell_icon_info, shell_icon_info_size, flags)
            Dim result_icon As Icon = Icon.FromHandle(shell_icon_info.IconHandle)
            If Not String.IsNullOrEmpty(save_icon_as) Then
                ' FileMode.Create overwrites an existing file of the same name.
                Dim ico_stream As New IO.FileStream(save_icon_as, IO.FileMode.Create)
                result_icon.Save(ico_stream)
                ico_stream.Close()
            End If
            ' Each icon returned here is also added to m_cached_icons, which keeps a reference for
            ' the module's lifetime; no shown code removes entries.
            m_cached_icons.Add(result_icon)
            Return result_icon
        Catch
        End Try
        Return Nothing
    End Function
    Public Function GetIconBitmap(ByVal FileName As String, ByVal iconindex As Int16, ByVal large As Boolean) As Bitmap
        Try
            Dim HICON_large As Integer = 0
            Dim HICON_small As Integer = 0
            ' One icon is requested. Both the large and the small handle come back through the
            ' ByRef integers, and count tells how many icons were extracted.
            Dim count As Integer = ExtractIconEx(FileName, iconindex, HICON_large, HICON_small, 1)
            If count <= 0 Then Return Nothing
            Dim handle As IntPtr
            ' Only the requested size is turned into the bitmap, but both non-zero handles are
            ' destroyed afterwards.
            If large Then
                handle = New IntPtr(HICON_large)
            Else
                handle = New IntPtr(HICON_small)
            End If

            Dim img As Bitmap = Bitmap.FromHicon(handle)
            If (HICON_large <> 0) Then DestroyIcon(HICON_large)
            If (HICON_small <> 0) Then DestroyIcon(HICON_small)
            Return img
        Catch
        End Try
        Return Nothing
    End Function
    ''' <summary>
    ''' Copies the image into a new Bitmap, creates a native icon from it, clones that icon so the
    ''' result no longer depends on the native handle, and then releases the handle and the
    ''' temporary bitmap.
    ''' </summary>
    Public Function ToIcon(ByVal bmp As Image) As Icon
        Dim bitmap As New Bitmap(bmp)

        Dim hIcon As IntPtr = bitmap.GetHicon
        Dim Icon As Icon = CType(Icon.FromHandle(hIcon).Clone(), Icon)
        DestroyIcon(hIcon.ToInt32)

        bitmap.Dispose()
        Return Icon
    End Function
    ''' <summary>
    ''' Each value equals a ShellIconFlags size bit (0 or 1), which is why GetShellIcon can add it
    ''' straight into its flags.
    ''' </summary>
    Public Enum IconSize
        LargeIcon = ShellIconFlags.LargeIconFlag
        SmallIcon = ShellIconFlags.SmallIconFlag
    End Enum
    Private ReadOnly m_cached_icons As New List(Of Icon)

    ''' <summary>
    ''' Sequential layout makes the fields marshal in declaration order when the structure is passed
    ''' ByRef to SHGetFileInfo.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential)> _
   Private Structure ShellFileInfo
        Public IconHandle As IntPtr
        Public IconIndex As Integer
        Public Attributes As Integer
        <MarshalAs(UnmanagedType.LPStr)> _
        Public DisplayName As String
        <MarshalAs(UnmanagedType.LPStr)> _
        Public TypeName As String

        Public Sub New(ByVal a As Boolean)
            IconHandle = IntPtr.Zero
            IconIndex = 0
            Attributes = 0
            DisplayName = Nothing
            TypeName = Nothing
        End Sub
    End Structure

    ''' <summary>
    ''' A Flags enum whose values are combined with Or and +. Of these, only Icon, UseFileAttributes
    ''' and the two size values are used in this module.
    ''' </summary>
    <Flags()> _
    Private Enum ShellIconFlags As Integer
        LinkOverlay = 512
        Icon = 256
        LargeIconFlag = 0
        SmallIconFlag = 1
        SystemIconIndex = 16384
        OpenIcon = 1024
        UseFileAttributes = 16
    End Enum

    ''' <summary>
    ''' Example: "shell32.dll,4" gives {SystemDirectory &amp; "\shell32.dll", "4"}, and "app.ico"
    ''' gives {SystemDirectory &amp; "\app.ico", "0"}. Text after a comma is kept exactly, so
    ''' "a.dll, 3" gives an index of " 3", and extra commas make the array longer than two elements.
    ''' </summary>
    Public Function SplitIconPath(ByVal str As String) As String()
        ' Indexes
        ' 0 = file path
        ' 1 = resource index
        Dim sIcoData(1) As String
        ' InStr is 1-based and returns 0 when the character is absent, so > 0 means a comma is
        ' present.
        If InStr(str, ",") > 0 Then
            sIcoData = str.Split(","c)
        Else

            sIcoData(0) = str
            sIcoData(1) = "0"
        End If

        If sIcoData(0).StartsWith(Chr(34)) AndAlso sIcoData(0).EndsWith(Chr(34)) Then
            ' Splitting "\"C:\x.dll\"" on the quote character gives "", "C:\x.dll", "", so element
            ' 1 is the unquoted path.
            sIcoData(0) = sIcoData(0).Split(Chr(34))(1)
        End If

        ' A name with no backslash is treated as a bare file name in the system directory; any
        ' value containing a backslash, relative or not, is left unchanged.
        If InStr(sIcoData(0), "\") = 0 Then
            sIcoData(0) = Environment.SystemDirectory & "\" & sIcoData(0)
        End If
        Return sIcoData
    End Function
End Module
