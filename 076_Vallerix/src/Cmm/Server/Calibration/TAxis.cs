/*
 * Names the three machine axes X, Y and Z as values 0 to 2.
 */
namespace Vallerix.Cmm.Server.Calibration
{
    public enum TAxis
    {
        axX = 0,
        axY = 1,
        axZ = 2,
    }
}
