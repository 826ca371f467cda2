/*
 * Managed wrapper for a COM head class. Using new on it asks COM to create the object registered
 * under its GUID, and LoadFromFile forwards a file name as a BSTR.
 */
namespace Tangram
{
    using System;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    [ComImport, Guid("B5C03FFB-57F4-4955-B199-7287D506A8CF"), TypeLibType((short) 2), ClassInterface((short) 0)]
    public class OleHeadClass : IHead, OleHead
    {
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0xc9)]
        public virtual extern void LoadFromFile([MarshalAs(UnmanagedType.BStr), In] string FileName);
    }
}
