/*
 * Numbers protocol modes from -1 to 4. Since protocolDefault is -1, default(TElementFieldProtocol)
 * is protocolNone (0), not protocolDefault.
 */
namespace Tangram {
    using System.Runtime.InteropServices;
    
    
    [Guid("C6D0C144-D3F5-4AF3-8331-CF8533A68AC6")]
    public enum TElementFieldProtocol {
        
        protocolDefault = -1,
        
        protocolNone = 0,
        
        protocolMis = 1,
        
        protocolDev = 2,
        
        protocolOOT = 3,
        
        protocolUnc = 4,
    }
}
