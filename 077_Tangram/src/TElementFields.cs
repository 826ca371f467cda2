/*
 * Numbers 51 element fields from 0 to 50 with no gaps, and every member is given an explicit
 * value. Inserting a member therefore needs a new number, and reordering the lines leaves the
 * values unchanged.
 */
namespace Tangram {
    using System.Runtime.InteropServices;
    
    
    [Guid("C1F5C826-1AB7-4C0F-B24D-317C214C8182")]
    public enum TElementFields {
        
        /// <summary>
        /// efX to efZ hold 0 to 2, so default(TElementFields) is efX rather than an unset marker.
        /// </summary>
        efX = 0,
        
        efY = 1,
        
        efZ = 2,
        
        efPR = 3,
        
        efPA = 4,
        
        efDIRX = 5,
        
        efDIRY = 6,
        
        efDIRZ = 7,
        
        efDIAM = 8,
        
        efHEIGHT = 9,
        
        efLENGTH = 10,
        
        efWIDTH = 11,
        
        efFORM = 12,
        
        efMAX = 13,
        
        efMIN = 14,
        
        efSIGMA = 15,
        
        efTOLLER = 16,
        
        efRADIUS = 17,
        
        efANGLE = 18,
        
        efFX1 = 19,
        
        efFX2 = 20,
        
        efFY1 = 21,
        
        efFY2 = 22,
        
        efFZ1 = 23,
        
        efFZ2 = 24,
        
        efDIST_B = 25,
        
        efANGLE_B = 26,
        
        efDIST_X = 27,
        
        efDIST_Y = 28,
        
        efDIST_Z = 29,
        
        efANG_XY = 30,
        
        efANG_YZ = 31,
        
        efANG_ZX = 32,
        
        efNORMX = 33,
        
        efNORMY = 34,
        
        efNORMZ = 35,
        
        efVERTEX_ANGLE = 36,
        
        /// <summary>
        /// MINDIAM is the one member without the ef prefix, so any lookup or filter on that prefix
        /// skips value 37.
        /// </summary>
        MINDIAM = 37,
        
        efVALUE = 38,
        
        /// <summary>
        /// From value 39 the names carry the efT_ prefix, and from 47 the efF_ prefix, up to the
        /// last value, 50.
        /// </summary>
        efT_POS = 39,
        
        efT_CONCEN = 40,
        
        efT_SYM = 41,
        
        efT_PARLEL = 42,
        
        efT_PERP = 43,
        
        efT_ANGLR = 44,
        
        efT_CRNOUT = 45,
        
        efT_TRNOUT = 46,
        
        efF_STRGHT = 47,
        
        efF_FLAT = 48,
        
        efF_CYLCTY = 49,
        
        efF_CIRLTY = 50,
    }
}
