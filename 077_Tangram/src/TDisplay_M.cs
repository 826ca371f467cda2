/*
 * Pairs an OutputFmtMask_M format with a template name marshaled as a BSTR, in a sequential layout
 * packed to 4 bytes.
 */
namespace Tangram {
    using System.Runtime.InteropServices;
    
    
    [Guid("F42B221B-4A97-4ADE-9ABA-5E3A51593738")]
    [StructLayoutAttribute(LayoutKind.Sequential, Pack=4)]
    public struct TDisplay_M {
        
        public OutputFmtMask_M Format;

        [MarshalAs(UnmanagedType.BStr)]
        public string TemplateName;
    }
}
