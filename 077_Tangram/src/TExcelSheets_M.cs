/*
 * Holds exactly two TExcelSheet_M values inline, Sheet1 then Sheet2, rather than an array, so the
 * layout fixes the count at two.
 */
namespace Tangram {
    using System.Runtime.InteropServices;
    
    
    [Guid("F13A1747-30AA-453E-AC98-F8AB1DBDB071")]
    [StructLayoutAttribute(LayoutKind.Sequential, Pack=4)]
    public struct TExcelSheets_M {
        
        public TExcelSheet_M Sheet1;
        
        public TExcelSheet_M Sheet2;
    }
}
