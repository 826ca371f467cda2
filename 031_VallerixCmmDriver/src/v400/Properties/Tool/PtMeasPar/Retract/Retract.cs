/*
 * Maps the point-measurement retract distance to cmc.Modes.CNC.RetractDistance through Act,
 * reading and writing it under a lock on the shared Cmc. Only Act is overridden here.
 */
using Vallerix.Cmm.Server.Interface.Properties.Catalogue.Ktool.PtMeasPar.Retract;

namespace Vallerix.Cmm.Driver.v400.Properties.Tool.PtMeasPar.Retract
{
    internal class Retract: ParamNumber
    {
        public Retract(Vallerix.Cmm.Driver.Devices.Cmc cmc): base(cmc)
        {

        }

        public override double Act
        {
            get
            {
                double theValue = 0;
                lock (cmc)
                {
                    theValue = cmc.Modes.CNC.RetractDistance;
                }
                return theValue;
            }
            set
            {
                lock (cmc)
                {
                    cmc.Modes.CNC.RetractDistance = value;
                }
            }
        }
    }
}
