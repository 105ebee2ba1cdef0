/*
 * Gives .NET code an early-bound COM view of the Windows Script Host shortcut object, whose
 * properties describe a link file and whose Load and Save read and write that file. The Guid is
 * the interface ID the runtime uses when a COM object is cast to this type. Every string crosses
 * the boundary as a BSTR, and each accessor repeats its member's dispatch ID.
 */
using System;
using System.Reflection;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace Interfaces
{
    // Интерфейсы для работы с WSH Shell.
    #region Interfaces
    
    [Guid("F935DC23-1CF0-11D0-ADB9-00C04FD58A0B")]
    [DefaultMember("FullName")]
    [ComImport()]
    [TypeLibType((short)0x1040)]
    public interface IWshShortcut
    {
        /// <summary>
        /// Read-only path of the link file, and the type's default member through DefaultMember.
        /// Keep the members in their declared order, because an imported COM interface maps its
        /// methods to call slots by that order.
        /// </summary>
        [DispId(0)]
        string
          FullName
        {
            [DispId(0)]
            [MethodImpl(MethodImplOptions.InternalCall)]
            [return: MarshalAs(UnmanagedType.BStr)]
            get;
        }

        /// <summary>
        /// Command-line arguments handed to the target when the shortcut is opened.
        /// </summary>
        [DispId(0x3e8)]
        string
          Arguments
        {
            [MethodImpl(MethodImplOptions.InternalCall)]
            [param: In]
            [param: MarshalAs(UnmanagedType.BStr)]
            [DispId(0x3e8)]
            set;
            [MethodImpl(MethodImplOptions.InternalCall)]
            [DispId(0x3e8)]
            [return: MarshalAs(UnmanagedType.BStr)]
            get;
        }

        [DispId(0x3e9)]
        string
          Description
        {
            [MethodImpl(MethodImplOptions.InternalCall)]
            [param: In]
            [param: MarshalAs(UnmanagedType.BStr)]
            [DispId(0x3e9)]
            set;
            [return: MarshalAs(UnmanagedType.BStr)]
            [MethodImpl(MethodImplOptions.InternalCall)]
            [DispId(0x3e9)]
            get;
        }

        /// <summary>
        /// Keyboard shortcut for the link, held as a string.
        /// </summary>
        [DispId(0x3ea)]
        string
          Hotkey
        {
            [return: MarshalAs(UnmanagedType.BStr)]
            [DispId(0x3ea)]
            [MethodImpl(MethodImplOptions.InternalCall)]
            get;
            [MethodImpl(MethodImplOptions.InternalCall)]
            [DispId(0x3ea)]
            [param: MarshalAs(UnmanagedType.BStr)]
            [param: In]
            set;
        }

        /// <summary>
        /// Icon source for the link, held as a string.
        /// </summary>
        [DispId(0x3eb)]
        string
          IconLocation
        {
            [MethodImpl(MethodImplOptions.InternalCall)]
            [return: MarshalAs(UnmanagedType.BStr)]
            [DispId(0x3eb)]
            get;
            [param: MarshalAs(UnmanagedType.BStr)]
            [param: In]
            [DispId(0x3eb)]
            [MethodImpl(MethodImplOptions.InternalCall)]
            set;
        }

        /// <summary>
        /// Has a setter only, so a relative path can be assigned here but never read back through
        /// this interface.
        /// </summary>
        [DispId(0x3ec)]
        string
          RelativePath
        {
            [MethodImpl(MethodImplOptions.InternalCall)]
            [param: In]
            [param: MarshalAs(UnmanagedType.BStr)]
            [DispId(0x3ec)]
            set;
        }

        /// <summary>
        /// File or program that the shortcut opens.
        /// </summary>
        [DispId(0x3ed)]
        string
          TargetPath
        {
            [DispId(0x3ed)]
            [return: MarshalAs(UnmanagedType.BStr)]
            [MethodImpl(MethodImplOptions.InternalCall)]
            get;
            [DispId(0x3ed)]
            [param: In]
            [param: MarshalAs(UnmanagedType.BStr)]
            [MethodImpl(MethodImplOptions.InternalCall)]
            set;
        }

        /// <summary>
        /// The only non-string property, so it has no BSTR marshaling, and its integer passes
        /// through unchanged.
        /// </summary>
        [DispId(0x3ee)]
        int WindowStyle
        {
            [MethodImpl(MethodImplOptions.InternalCall)]
            [DispId(0x3ee)]
            get;
            [param: In]
            [MethodImpl(MethodImplOptions.InternalCall)]
            [DispId(0x3ee)]
            set;
        }

        /// <summary>
        /// Folder the target starts in.
        /// </summary>
        [DispId(0x3ef)]
        string
          WorkingDirectory
        {
            [DispId(0x3ef)]
            [return: MarshalAs(UnmanagedType.BStr)]
            [MethodImpl(MethodImplOptions.InternalCall)]
            get;
            [MethodImpl(MethodImplOptions.InternalCall)]
            [DispId(0x3ef)]
            [param: In]
            [param: MarshalAs(UnmanagedType.BStr)]
            set;
        }

        /// <summary>
        /// Reads the existing link file at PathLink into this object's properties.
        /// </summary>
        [DispId(0x7d0)]
        [TypeLibFunc((short)0x40), MethodImpl(MethodImplOptions.InternalCall)]
        void Load([In, MarshalAs(UnmanagedType.BStr)] string PathLink);
        /// <summary>
        /// Writes the current property values to the link file named by FullName.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(0x7d1)]
        void Save();
    }
    
    #endregion
}
