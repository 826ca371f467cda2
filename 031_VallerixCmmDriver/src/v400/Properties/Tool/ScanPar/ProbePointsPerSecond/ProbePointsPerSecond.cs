/*
 * Holds the probe points per second as a plain Act property over
 * cmc.Modes.Scan.ProbePointsPerSecond, locked on the Cmc for each read and write. It derives from
 * Property rather than ParamNumber, so Act is not an override and the class defines no Max of its
 * own.
 */
using Vallerix.Cmm.Server.Interface.Properties.Catalogue.Ktool.ScanPar;

namespace Vallerix.Cmm.Driver.v400.Properties.Tool.ScanPar.ProbePointsPerSecond
{
    internal class ProbePointsPerSecond: Property
    {
        public ProbePointsPerSecond(Vallerix.Cmm.Driver.Devices.Cmc cmc): base(cmc)
        {

        }

        public double Act
        {
            get
            {
                double theValue = 0;
                lock (cmc)
                {
                    theValue = cmc.Modes.Scan.ProbePointsPerSecond;
                }
                return theValue;
            }
            set
            {
                lock (cmc)
                {
                    cmc.Modes.Scan.ProbePointsPerSecond = value;
                }
            }
        }
    }
}
