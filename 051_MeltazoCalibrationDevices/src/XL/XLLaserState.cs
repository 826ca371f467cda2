/*
 * Laser state values 0 to 7, the range of the three-bit LaserState field in XLLaserStatus.
 */
namespace Meltazo.Calibration.Devices.XL
{
    public enum XLLaserState
    {
        PowerOn = 0,
        SuperPreheat = 1,
        Preheat = 2,
        StabilizingFrequency = 3,
        Stable = 7
    }
}
