' Wraps the Windows SHChangeNotify function from shell32 so other code can tell the shell that
' file associations changed. The event and flag constants are declared as UInteger enums, and
' NotifyAssociationChanged is the single shortcut, passing no items.
Imports System.Runtime.InteropServices

Friend Class ShellNotifier
    ''' <summary>
    ''' The Sub body is empty because DllImport binds it to the native function, and its four
    ''' arguments map straight to the native parameters.
    ''' </summary>
    <DllImport("shell32.dll", EntryPoint:="SHChangeNotify", CharSet:=CharSet.Auto)>
    Public Shared Sub SHChangeNotify(ByVal wEventId As UInteger, ByVal uFlags As UInteger, ByVal dwItem1 As IntPtr, ByVal dwItem2 As IntPtr)
    End Sub

    Public Shared Sub NotifyAssociationChanged()
        ' For AssociationChanged the two item pointers carry nothing, so IntPtr.Zero is passed for
        ' both along with the IdList flag, which has the value 0.
        SHChangeNotify(ShellChangeEvent.AssociationChanged, ChangeNotifyFlags.IdList, IntPtr.Zero, IntPtr.Zero)
    End Sub

    ''' <summary>
    ''' These values are bits that can be Or-ed together as wEventId. AllEvents sets every bit below
    ''' Interrupt, which is &amp;H80000000.
    ''' </summary>
    Public Enum ShellChangeEvent As UInteger
        AllEvents = &H7FFFFFFFUI
        AssociationChanged = &H8000000UI
        Attributes = &H800UI
        Create = 2UI
        Delete = 4UI
        CommonEvents = &H2381FUI
        DriveAdd = &H100UI
        DriveAddGui = &H10000UI
        DriveRemoved = &H80UI
        ExtendedEvent = &H4000000UI
        FreeSpace = &H40000UI
        DefaultEvents = &HC0581E0UI
        Interrupt = &H80000000UI
        MediaInserted = &H20UI
        MediaRemoved = &H40UI
        MakeDirectory = 8UI
        NetShare = &H200UI
        NetUnshare = &H400UI
        RenameFolder = &H20000UI
        RenameItem = 1UI
        RemoveDirectory = &H10UI
        ServerDisconnect = &H4000UI
        UpdateDirectory = &H1000UI
        UpdateImage = &H8000UI
        UpdateItem = &H2000UI
    End Enum


    ''' <summary>
    ''' The low byte, selected by TypeMask (&amp;HFF), says how dwItem1 and dwItem2 are read. Flush
    ''' and FlushNoWait are higher bits that combine with one of the type values.
    ''' </summary>
    Public Enum ChangeNotifyFlags As UInteger
        DwordFlag = 3UI
        Flush = &H1000UI
        FlushNoWait = &H2000UI
        IdList = 0UI
        PathAnsi = 1UI
        Path = 5UI
        PrinterAnsi = 2UI
        Printer = 6UI
        TypeMask = &HFFUI
    End Enum
End Class
