/*
 * Names seven axis directions: ad3D as 0, then positive and negative X, Y and Z as 1 to 6.
 */
namespace Vallerix.Cmm.Server.Calibration
{
    public enum TAxisDirection
    {
        ad3D = 0,
        adXpos = 1,
        adXneg = 2,
        adYpos = 3,
        adYneg = 4,
        adZpos = 5,
        adZneg = 6,
    }

}
