/*
 * Exposes the positioning acceleration of CNC mode as a ParamNumber: Max reads
 * PositioningAccelerationMaximum and Act reads or writes PositioningAccelerationDesired in
 * cmc.Modes.CNC. Each access locks the shared Cmc, which the other tool parameter classes here
 * also lock, so these reads and writes do not overlap.
 */
using Vallerix.Cmm.Server.Interface.Properties.Catalogue.Ktool.GoToPar.Accel;

namespace Vallerix.Cmm.Driver.v400.Properties.Tool.GoToPar.Accel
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
                    theValue = cmc.Modes.CNC.PositioningAccelerationMaximum;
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
                    theValue = cmc.Modes.CNC.PositioningAccelerationDesired;
                }
                return theValue;
            }
            set
            {
                lock (cmc)
                {
                    cmc.Modes.CNC.PositioningAccelerationDesired = value;
                }
            }
        }
    }
}
