/*
 * Matches the negative-limit class for the positive side. Each of X, Y and Z reads
 * SoftwareLimitPositive from the matching cmc.Motors entry while locking cmc, with no setter and
 * no caching.
 */
using Vallerix.Cmm.Driver.Devices;

namespace Vallerix.Cmm.Driver.v400.Properties.CNC.SoftwareLimits.Positive
{
    class Positive : Property
    {
        public Positive(Vallerix.Cmm.Driver.Devices.Cmc cmc) : base (cmc) {

        }

        /// <summary>
        /// The lock on cmc orders this read with every other accessor here that locks the same cmc
        /// instance.
        /// </summary>
        public double X {
            get { 
                double pos = 0.0;
                lock (cmc) {
                    pos = cmc.Motors[CmcMotors.X].SoftwareLimitPositive;
                }

                return pos;
            }
        }

        public double Y {
            get {
                double pos = 0.0;
                lock (cmc)
                {
                    pos = cmc.Motors[CmcMotors.Y].SoftwareLimitPositive;
                }
                return pos;
            }
        }

        public double Z {
            get { 
                double pos = 0.0;
                lock (cmc)
                {
                    pos = cmc.Motors[CmcMotors.Z].SoftwareLimitPositive;
                }

                return pos;
            }
        }
    }
}
