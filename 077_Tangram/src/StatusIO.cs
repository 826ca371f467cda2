/*
 * Names two states numbered 1 and 2, so default(StatusIO), which is 0, matches neither member.
 */
namespace Tangram {
    using System.Runtime.InteropServices;
    
    
    [Guid("56E130D6-C02A-4DE6-AE4A-034FE8CBA762")]
    public enum StatusIO {
        
        BitOn = 1,
        
        BitOff = 2,
    }
}
