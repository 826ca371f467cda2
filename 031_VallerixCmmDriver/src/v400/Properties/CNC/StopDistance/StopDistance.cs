/*
 * Exposes the CNC measurement-move stop distance as a read-write double stored in cmc.Modes.CNC,
 * locking cmc on both get and set.
 */
using Vallerix.Cmm.Driver.Devices;

namespace Vallerix.Cmm.Driver.v400.Properties.CNC.StopDistance
{
    class StopDistance : Property
    {
        public StopDistance(Vallerix.Cmm.Driver.Devices.Cmc cmc)  : base (cmc) { 
            
        }

        public double MeasurementMove {
            get {
                double length = 0.0;
                lock (cmc) {
                    length = cmc.Modes.CNC.MeasurementMoveStopDistance;
                }
                return length;
            }

            // The value is written unchanged and with no range check here, so zero or negative
            // distances pass through to cmc.
            set {
                lock (cmc)
                {
                    cmc.Modes.CNC.MeasurementMoveStopDistance = value;
                }
            }
        }
    }
}
