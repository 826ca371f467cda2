/*
 * Managed wrapper for a COM element class. Using new on it asks COM to create the object
 * registered under its GUID, and ActualToNominal forwards one int field ID.
 */
namespace Tangram
{
    using System;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    [ComImport, Guid("434BC6FE-0080-4E21-91C5-33906618989E"), TypeLibType((short) 2), ClassInterface((short) 0)]
    public class OleElementClass : IElement, OleElement
    {
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0xca)]
        public virtual extern void ActualToNominal([In] int FieldID);
    }
}
