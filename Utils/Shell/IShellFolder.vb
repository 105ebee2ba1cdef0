' Declares the shell IShellFolder COM interface, which turns display names into item ID lists and
' lets code enumerate, compare, bind to, describe and rename the items of a shell folder. Every
' method keeps PreserveSig, so each one returns its HRESULT as an Integer and callers must check
' that value instead of catching exceptions. The declaration order follows the native vtable and
' must not change.
Imports Utils.Shell
Imports System.Runtime.InteropServices

Namespace Shell
<ComImportAttribute(), GuidAttribute("000214E6-0000-0000-C000-000000000046"), InterfaceTypeAttribute(ComInterfaceType.InterfaceIsIUnknown)> _
Public Interface IShellFolder
    ''' <summary>
    ''' On input, pdwAttributes holds the attribute mask to query, and it comes back filled in.
    ''' ppidl receives a native item ID list.
    ''' </summary>
    <PreserveSig()> Function ParseDisplayName(ByVal hwnd As IntPtr, ByVal pbc As IntPtr, <MarshalAsAttribute(UnmanagedType.LPWStr)> ByVal pszDisplayName As String, ByRef pchEaten As UInteger, <OutAttribute()> ByRef ppidl As IntPtr, ByRef pdwAttributes As UInteger) As Integer
    <PreserveSig()> Function EnumObjects(ByVal hwnd As IntPtr, ByVal grfFlags As Integer, <OutAttribute()> ByRef ppenumIDList As IntPtr) As Integer
    ''' <summary>
    ''' ppv receives a raw interface pointer, which the caller must convert and release.
    ''' </summary>
    <PreserveSig()> Function BindToObject(ByVal pidl As IntPtr, ByVal pbc As IntPtr, ByVal riid As Guid, <OutAttribute()> ByRef ppv As IntPtr) As Integer
    <PreserveSig()> Function BindToStorage(ByVal pidl As IntPtr, ByVal pbc As IntPtr, ByVal riid As Guid, <OutAttribute()> ByRef ppv As IntPtr) As Integer
    <PreserveSig()> Function CompareIDs(ByVal lParam As Integer, ByVal pidl1 As IntPtr, ByVal pidl2 As IntPtr) As Integer
    <PreserveSig()> Function CreateViewObject(ByVal hwndOwner As IntPtr, ByVal riid As Guid, <OutAttribute()> ByRef ppv As IntPtr) As Integer
    ''' <summary>
    ''' SizeParamIndex 0 tells the marshaler that cidl gives the number of entries in apidl.
    ''' </summary>
    <PreserveSig()> Function GetAttributesOf(ByVal cidl As UInteger, <MarshalAs(UnmanagedType.LPArray, SizeParamIndex:=0)> ByVal apidl() As IntPtr, ByRef rgfInOut As UInteger) As Integer
    <PreserveSig()> Function GetUIObjectOf(ByVal hwndOwner As IntPtr, ByVal cidl As UInteger, ByVal apidl() As IntPtr, ByVal riid As Guid, ByRef rgfReserved As UInteger, <OutAttribute()> ByRef ppv As IntPtr) As Integer
    ''' <summary>
    ''' pName receives a STRRET, which must be converted to a string before use.
    ''' </summary>
    <PreserveSig()> Function GetDisplayNameOf(ByVal pidl As IntPtr, ByVal uFlags As UInteger, <OutAttribute()> ByRef pName As ShellNative.STRRET) As Integer
    <PreserveSig()> Function SetNameOf(ByVal hwnd As IntPtr, ByVal pidl As IntPtr, <MarshalAs(UnmanagedType.LPWStr)> ByVal pszName As String, ByVal uFlags As UInteger, <OutAttribute()> ByRef ppidlOut As IntPtr) As Integer
End Interface
End Namespace
