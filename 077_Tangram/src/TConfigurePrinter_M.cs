/*
 * Groups printer output settings in a sequential layout packed to 4 bytes, with the strings
 * marshaled as BSTRs. Enabled is a 16-bit short rather than a bool, and Format is a plain int,
 * whereas TDisplay_M types its Format as OutputFmtMask_M.
 */
namespace Tangram {
    using System.Runtime.InteropServices;
    
    
    [Guid("CB3B1FBB-8248-42D9-86DA-D41E67C9ECF4")]
    [StructLayoutAttribute(LayoutKind.Sequential, Pack=4)]
    public struct TConfigurePrinter_M {
        
        public short Enabled;

        [MarshalAs(UnmanagedType.BStr)]
        public string PrinterName;
        
        public TReportOrientation_M Layout;
        
        public int Format;

        [MarshalAs(UnmanagedType.BStr)]
        public string TemplateName;
    }
}
