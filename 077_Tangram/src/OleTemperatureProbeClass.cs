/*
 * Exposes one COM call on a temperature probe object, OverrideValue, which passes a double through
 * to the COM side. The runtime provides the body, and DispId 205 is what late-bound callers use.
 */
namespace Tangram {
    using System.Runtime.InteropServices;
    using System.Runtime.CompilerServices;
    
    
    [TypeLibType(TypeLibTypeFlags.FCanCreate)]
    [ComImport()]
    [ClassInterface(ClassInterfaceType.None)]
    [Guid("042D49D9-1E1D-42AB-BB83-617FBEDDEC81")]
    public class OleTemperatureProbeClass : ITemperatureProbe, OleTemperatureProbe {
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [DispId(205)]
        public virtual extern void OverrideValue([In] double Value);
    }
}
