/*
 * Pairs a TDirection with a side distance stored as a double.
 */
namespace Vallerix.Cmm.Server.Calibration
{
    public struct TSphereInvestigateMode
    {
        public TDirection Direction;
        public double SideDistance;
    }
}
