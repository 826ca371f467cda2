/*
 * Lists output channels as powers of two so they can be ORed into one mask, for example chTEXT_M |
 * chPDF_M is 1 + 8 = 9. No Flags attribute is declared.
 */
namespace Tangram {
    using System.Runtime.InteropServices;
    
    
    [Guid("AB93DE29-07E5-4959-BAC0-32AA58F3982C")]
    public enum TChannel_M {
        
        chTEXT_M = 1,
        
        chRTF_M = 2,
        
        chHTML_M = 4,
        
        chPDF_M = 8,
        
        chPrinter_M = 16,
        
        chCSV_M = 32,
        
        chXML_M = 64,
        
        chQDAS_M = 128,
        
        chSimplePDF_M = 256,
    }
}
