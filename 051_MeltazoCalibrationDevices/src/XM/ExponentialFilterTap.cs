/*
 * Filter tap choices for SetFilterConfiguration. None, at 0, is the default value.
 */
namespace Meltazo.Calibration.Devices.XM
{
    public enum ExponentialFilterTap
    {
        None = 0,
        FT1 = 1,
        FT2 = 2,
        FT3 = 3
    }
}
