/*
 * Managed wrapper for a COM class implementing OleMeasuredPoints, the type GetMeasuredPoints
 * returns. Using new on it asks COM to create the object under its GUID; Clear takes no arguments,
 * and Add passes one OleMeasuredPoint and returns an int.
 */
namespace Tangram
{
    using System;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    [ComImport, TypeLibType((short) 2), ClassInterface((short) 0), Guid("C733D0E4-04E7-4AAB-9F99-206E6D4C6E81")]
    public class OleMeasuredPointsClass : IMeasuredPoints, OleMeasuredPoints
    {
        [DispId(0xcb), MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern void Clear();
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0xcc)]
        public virtual extern int Add([MarshalAs(UnmanagedType.Interface), In] OleMeasuredPoint Item);
    }
}
