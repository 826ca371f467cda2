/*
 * Exposes the scan speed: Max reads cmc.Modes.Scan.VelocityMaximum and Act reads or writes
 * cmc.Modes.Scan.VelocityDesired. Every access locks the shared Cmc, the same object the other
 * tool parameter classes lock, so reads never see a write half done.
 */
using Vallerix.Cmm.Server.Interface.Properties.Catalogue.Ktool.ScanPar.Speed;

namespace Vallerix.Cmm.Driver.v400.Properties.Tool.ScanPar.Speed
{
    internal class Speed: ParamNumber
    {
        public Speed(Vallerix.Cmm.Driver.Devices.Cmc cmc): base(cmc)
        {

        }

        public override double Max
        {
            get
            {
                double theValue = 0;
                lock (cmc)
                {
                    theValue = cmc.Modes.Scan.VelocityMaximum;
                }
                return theValue;
            }
        }

        public override double Act
        {
            get
            {
                double theValue = 0;
                lock (cmc)
                {
                    theValue = cmc.Modes.Scan.VelocityDesired;
                }
                return theValue;
            }
            set
            {
                lock (cmc)
                {
                    cmc.Modes.Scan.VelocityDesired = value;
                }
            }
        }
    }
}
