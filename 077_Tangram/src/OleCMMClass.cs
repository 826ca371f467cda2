/*
 * Managed wrapper for a COM class. Using new on it asks COM to create the object registered under
 * its GUID, and LoadFromFile forwards a file name as a BSTR.
 */
namespace Tangram
{
    using System;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    [ComImport, ClassInterface((short) 0), TypeLibType((short) 2), Guid("CD08F683-3335-4F26-A0B1-6F67189FF205")]
    public class OleCMMClass : ICMM, OleCMM
    {
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0xc9)]
        public virtual extern void LoadFromFile([MarshalAs(UnmanagedType.BStr), In] string FileName);
    }
}
