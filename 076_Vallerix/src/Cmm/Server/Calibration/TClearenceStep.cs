/*
 * Pairs an integer step number with a TRotation value.
 */
namespace Vallerix.Cmm.Server.Calibration
{
    public struct TClearenceStep
    {
        public int Step;
        public TRotation Rotation;
    }
}
