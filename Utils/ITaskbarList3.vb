' Declares the Windows shell ITaskbarList3 COM interface so that managed code can manage taskbar
' tabs and show progress on a window's taskbar button. The methods follow the native vtable order
' of ITaskbarList, ITaskbarList2 and ITaskbarList3, so reordering them would call the wrong native
' slot.
Imports System.Runtime.InteropServices

<ComImport()> _
<Guid("ea1afb91-9e28-4b86-90e9-9e9f8a5eefaf")> _
<InterfaceType(ComInterfaceType.InterfaceIsIUnknown)> _
Interface ITaskbarList3
    ' ITaskbarList
    <PreserveSig()> _
    Sub HrInit()

    <PreserveSig()> _
    Sub AddTab(ByVal hwnd As IntPtr)

    <PreserveSig()> _
    Sub DeleteTab(ByVal hwnd As IntPtr)

    <PreserveSig()> _
    Sub ActivateTab(ByVal hwnd As IntPtr)

    <PreserveSig()> _
    Sub SetActiveAlt(ByVal hwnd As IntPtr)

    ' ITaskbarList2
    <PreserveSig()> _
    Sub MarkFullscreenWindow(ByVal hwnd As IntPtr, <MarshalAs(UnmanagedType.Bool)> ByVal fFullscreen As Boolean)

    ' ITaskbarList3
    Sub SetProgressValue(ByVal hwnd As IntPtr, ByVal ullCompleted As UInt64, ByVal ullTotal As UInt64)
    ''' <summary>
    ''' The tbpFlags argument takes a TaskbarProgressState value.
    ''' </summary>
    Sub SetProgressState(ByVal hwnd As IntPtr, ByVal tbpFlags As TaskbarProgressState)
End Interface
