/*
 * Describes one sheet output: a 16-bit Enabled short, a file name and a path as BSTRs, and an
 * OutputFmtMask_M format. The fields use a sequential layout packed to 4 bytes.
 */
namespace Tangram {
    using System.Runtime.InteropServices;
    
    
    [Guid("2BC86759-7EF0-40E0-B632-892F308A0B88")]
    [StructLayoutAttribute(LayoutKind.Sequential, Pack=4)]
    public struct TExcelSheet_M {
        
        public short Enabled;

        [MarshalAs(UnmanagedType.BStr)]
        public string FileName;

        public OutputFmtMask_M Format;

        [MarshalAs(UnmanagedType.BStr)]
        public string path;
    }
}
