/*
 * Exposes the scan acceleration: Max returns cmc.Modes.Scan.AccelerationMaximum and Act reads or
 * writes cmc.Modes.Scan.AccelerationDesired. Each access locks the shared Cmc, so scan settings
 * and the CNC-mode parameters cannot be changed at the same moment through these classes.
 */
using Vallerix.Cmm.Server.Interface.Properties.Catalogue.Ktool.ScanPar.Accel;

namespace Vallerix.Cmm.Driver.v400.Properties.Tool.ScanPar.Accel
{
    internal class Accel: ParamNumber
    {
        public Accel(Vallerix.Cmm.Driver.Devices.Cmc cmc): base(cmc)
        {

        }

        public override double Max
        {
            get
            {
                double theValue = 0;
                lock (cmc)
                {
                    theValue = cmc.Modes.Scan.AccelerationMaximum;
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
                    theValue = cmc.Modes.Scan.AccelerationDesired;
                }
                return theValue;
            }
            set
            {
                lock (cmc)
                {
                    cmc.Modes.Scan.AccelerationDesired = value;
                }
            }
        }
    }
}
