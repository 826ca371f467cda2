/*
 * Exposes one COM call on a temperature probe list, OverrideValues, which takes a single double
 * for the call rather than one value per probe. The runtime supplies the body, and late binding
 * uses DispId 204.
 */
namespace Tangram {
    using System.Runtime.InteropServices;
    using System.Runtime.CompilerServices;
    
    
    [TypeLibType(TypeLibTypeFlags.FCanCreate)]
    [ClassInterface(ClassInterfaceType.None)]
    [Guid("FD85BD9A-0C29-4B6B-B75A-EB2B60D42DC1")]
    [ComImport()]
    public class OleTemperatureProbeListClass : ITemperatureProbeList, OleTemperatureProbeList {
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [DispId(204)]
        public virtual extern void OverrideValues([In] double Value);
    }
}
