/*
 * Maps the positioning speed to cmc.Modes.CNC: Max is the read-only PositioningVelocityMaximum and
 * Act reads and writes PositioningVelocityDesired. Every access runs under a lock on the Cmc, the
 * object the other tool parameter classes lock too, so each read or write finishes before another
 * locked access begins.
 */
using Vallerix.Cmm.Server.Interface.Properties.Catalogue.Ktool.GoToPar.Speed;

namespace Vallerix.Cmm.Driver.v400.Properties.Tool.GoToPar.Speed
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
                    theValue = cmc.Modes.CNC.PositioningVelocityMaximum;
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
                    theValue = cmc.Modes.CNC.PositioningVelocityDesired;
                }
                return theValue;
            }
            set
            {
                lock (cmc)
                {
                    cmc.Modes.CNC.PositioningVelocityDesired = value;
                }
            }
        }
    }
}
