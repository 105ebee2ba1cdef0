' Declares the shell IFolderFilter COM interface, which a managed class implements to decide which
' items a shell folder view lists.
Imports Utils.Shell
Imports System.Runtime.InteropServices

Namespace Shell
<ComImport(), Guid("9CC22886-DC8E-11d2-B1D0-00C04F8EEB3E"), InterfaceType(ComInterfaceType.InterfaceIsIUnknown)> _
Public Interface IFolderFilter
    ''' <summary>
    ''' Because of PreserveSig, an implementation returns its HRESULT directly and no exception is
    ''' raised.
    ''' </summary>
    <PreserveSig()> _
    Function ShouldShow(<MarshalAs(UnmanagedType.Interface)> ByVal psf As [Object], ByVal pidlFolder As IntPtr, ByVal pidlItem As IntPtr) As Integer
    ''' <summary>
    ''' The implementation fills pgrfFlags with enumeration flags.
    ''' </summary>
    <PreserveSig()> _
    Function GetEnumFlags(<MarshalAs(UnmanagedType.Interface)> ByVal psf As [Object], ByVal pidlFolder As IntPtr, ByVal phwnd As IntPtr, <Out()> ByRef pgrfFlags As UInteger) As Integer
End Interface
End Namespace
