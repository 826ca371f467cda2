/*
 * Reports the negative software travel limit of the X, Y and Z motors. Each value is read from the
 * matching cmc.Motors entry while holding a lock on cmc. These values are read-only here and are
 * fetched again on every get, not cached.
 */
using Vallerix.Cmm.Driver.Devices;

namespace Vallerix.Cmm.Driver.v400.Properties.CNC.SoftwareLimits.Negative
{
    class Negative : Property
    {
        public Negative(Vallerix.Cmm.Driver.Devices.Cmc cmc)  : base(cmc) { 
            
        }

        /// <summary>
        /// Each axis getter indexes Motors with its own CmcMotors member. The 0.0 start value is
        /// always replaced by the motor's value before the return, because the read has no branch.
        /// </summary>
        public double X {
            get {
                double pos = 0.0;
                lock (cmc)
                {
                    pos = cmc.Motors[CmcMotors.X].SoftwareLimitNegative;
                }

                return pos;
            }
        }

        public double Y {
            get
            {
                double pos = 0.0;
                lock (cmc)
                {
                    pos = cmc.Motors[CmcMotors.Y].SoftwareLimitNegative;
                }
                return pos;
            }
        }

        public double Z {
            get { 
                double pos = 0.0;
                lock (cmc)
                {
                    pos = cmc.Motors[CmcMotors.Z].SoftwareLimitNegative;
                }

                return pos;
            }
        }
    }
}
