' Declares the COM IMalloc allocator interface for native memory blocks. Its methods keep the
' native vtable order that follows IUnknown.
Imports Utils.Shell
Imports System.Runtime.InteropServices

Namespace Shell
<ComImport(), Guid("00000002-0000-0000-C000-000000000046"), InterfaceType(ComInterfaceType.InterfaceIsIUnknown)> _
Public Interface IMalloc
    <PreserveSig()> _
    Function Alloc(ByVal cb As UInteger) As IntPtr
    <PreserveSig()> _
    Function Realloc(ByVal pv As IntPtr, ByVal cb As UInteger) As IntPtr
    ''' <summary>
    ''' Free releases a block that this allocator gave out.
    ''' </summary>
    <PreserveSig()> _
    Sub Free(ByVal pv As IntPtr)
    <PreserveSig()> _
    Function GetSize(ByVal pv As IntPtr) As UInteger
    ''' <summary>
    ''' DidAlloc reports whether pv came from this allocator.
    ''' </summary>
    <PreserveSig()> _
    Function DidAlloc(ByVal pv As IntPtr) As Short
    <PreserveSig()> _
    Sub HeapMinimize()
End Interface
End Namespace
