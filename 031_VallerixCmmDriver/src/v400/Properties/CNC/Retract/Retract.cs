/*
 * Exposes one read-write flag that maps straight onto cmc.Modes.CNC.NoCNCRetract, so true here
 * means NoCNCRetract is true on the shared cmc object.
 */
using Vallerix.Cmm.Driver.Devices;

namespace Vallerix.Cmm.Driver.v400.Properties.CNC.Retract
{
    class Retract : Property
    {
        public Retract(Vallerix.Cmm.Driver.Devices.Cmc cmc) : base(cmc) { 
        
        }

        public bool Disable {
            get {
                bool value = false;
                // Locking on cmc keeps this read from overlapping any other accessor that locks
                // the same cmc instance.
                lock (cmc)
                {
                    value = cmc.Modes.CNC.NoCNCRetract;
                }

                return value;
            }

            set {
                lock (cmc)
                {
                    cmc.Modes.CNC.NoCNCRetract = value;
                }
            }
        }
    }
}
