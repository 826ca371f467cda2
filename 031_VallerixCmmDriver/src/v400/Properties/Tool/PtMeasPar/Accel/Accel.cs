/*
 * Exposes the measuring acceleration of CNC mode: Max returns MeasuringAccelerationMaximum and Act
 * gets or sets MeasuringAccelerationDesired on cmc.Modes.CNC. Both go through a lock on the shared
 * Cmc, so a write here cannot interleave with other tool parameter accesses that lock the same
 * object.
 */
using Vallerix.Cmm.Server.Interface.Properties.Catalogue.Ktool.PtMeasPar.Accel;

namespace Vallerix.Cmm.Driver.v400.Properties.Tool.PtMeasPar.Accel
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
                    theValue = cmc.Modes.CNC.MeasuringAccelerationMaximum;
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
                    theValue = cmc.Modes.CNC.MeasuringAccelerationDesired;
                }
                return theValue;
            }
            set
            {
                lock (cmc)
                {
                    cmc.Modes.CNC.MeasuringAccelerationDesired = value;
                }
            }
        }
    }
}
