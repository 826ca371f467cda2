/*
 * Holds a lower and an upper degree limit as 16-bit integers.
 */
namespace Vallerix.Cmm.Server.Calibration
{
    internal struct TAngleLimit
    {
        public short LowerDegree;
        public short UpperDegree;
    }
}
