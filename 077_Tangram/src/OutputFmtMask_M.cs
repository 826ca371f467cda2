/*
 * Lists four output formats as plain codes 0 to 3, not bit values as in TChannel_M, so default is
 * Fmt_HTML_M.
 */
namespace Tangram {
    using System.Runtime.InteropServices;
    
    
    [Guid("067A18DD-B6E1-43D7-9404-13525261B84A")]
    public enum OutputFmtMask_M {
        
        Fmt_HTML_M = 0,
        
        Fmt_ASCII_M = 1,
        
        Fmt_DMIS_M = 2,
        
        Fmt_PDF_M = 3,
    }
}
