' Declares the shell IFolderFilterSite COM interface, which hands an IFolderFilter implementation
' to the host through SetFilter.
Imports Utils.Shell
Imports System.Runtime.InteropServices

Namespace Shell
<ComImport(), Guid("C0A651F5-B48B-11d2-B5ED-006097C686F6"), InterfaceType(ComInterfaceType.InterfaceIsIUnknown)> _
Public Interface IFolderFilterSite
    <PreserveSig()> _
    Function SetFilter(<MarshalAs(UnmanagedType.Interface)> ByVal punk As [Object]) As Integer
End Interface
End Namespace
