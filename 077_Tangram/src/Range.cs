/*
 * Carries a Min and Max pair as two ints laid out in order with 4-byte packing, eight bytes in
 * all.
 */
namespace Tangram {
    using System.Runtime.InteropServices;
    
    
    [Guid("0FAF1B2C-46C6-4EF1-A800-443F1B8A2FF3")]
    [StructLayoutAttribute(LayoutKind.Sequential, Pack=4)]
    public struct Range {
        
        public int Min;
        
        public int Max;
    }
}
