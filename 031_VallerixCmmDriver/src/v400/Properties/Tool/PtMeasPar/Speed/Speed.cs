/*
 * Exposes the measuring speed of CNC mode: Max reads MeasuringVelocityMaximum and Act reads or
 * writes MeasuringVelocityDesired on cmc.Modes.CNC. Each access is wrapped in a lock on the shared
 * Cmc, keeping it from overlapping other tool parameter accesses that lock the same object.
 */
using Vallerix.Cmm.Server.Interface.Properties.Catalogue.Ktool.PtMeasPar.Speed;

namespace Vallerix.Cmm.Driver.v400.Properties.Tool.PtMeasPar.Speed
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
                    theValue = cmc.Modes.CNC.MeasuringVelocityMaximum;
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
                    theValue = cmc.Modes.CNC.MeasuringVelocityDesired;
                }
                return theValue;
            }
            set
            {
                lock (cmc)
                {
                    cmc.Modes.CNC.MeasuringVelocityDesired = value;
                }
            }
        }
    }
}
