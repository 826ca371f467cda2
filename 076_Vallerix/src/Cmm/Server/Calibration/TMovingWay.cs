/*
 * Names two moving directions: clockwise as 0 and counterclockwise as 1.
 */
namespace Vallerix.Cmm.Server.Calibration
{
    public enum TMovingWay
    {
        mwClockWise = 0,
        mwCounterClockWise = 1
    }
}
