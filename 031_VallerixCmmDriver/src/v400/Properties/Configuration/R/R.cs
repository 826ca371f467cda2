/*
 * Exposes the rotary axis unit held in cmc.RotaryAxisUnitDefinition as a plain int, casting to and
 * from RotaryAxisUnit under a lock on cmc.
 */
using Vallerix.Cmm.Driver.Devices;

namespace Vallerix.Cmm.Driver.v400.Properties.Configuration.R
{
    internal class R : Property
    {
        public R(Vallerix.Cmm.Driver.Devices.Cmc cmc) : base(cmc) { 
            
        }

        public int Unit {
            get {
                RotaryAxisUnit value = 0;
                lock (cmc)
                {
                        value = cmc.RotaryAxisUnitDefinition;     
                }

                return (int)value;
            }

            set {
                int tmp = value;
                lock (cmc)
                {
                    // The enum cast accepts any int, including values with no named RotaryAxisUnit
                    // member, and the getter then returns that same number.
                    cmc.RotaryAxisUnitDefinition = (RotaryAxisUnit)tmp;
                }
            }
        }
    }
}
