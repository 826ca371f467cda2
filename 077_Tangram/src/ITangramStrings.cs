/*
 * Describes a COM string list that can be cleared, given one item at a time through Add (which
 * returns an int), or filled from a file path; the runtime forwards every call.
 */
namespace Tangram
{
    using System;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    [Guid("D799C941-704E-43F2-8A48-AF3DFD0C7D89"), ComImport, TypeLibType((short) 4160)]
    public interface ITangramStrings
    {
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0xcb)]
        void Clear();
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0xcc)]
        int Add([MarshalAs(UnmanagedType.BStr), In] string Item);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0xcd)]
        void LoadFromFile([MarshalAs(UnmanagedType.BStr), In] string path);
    }
}
