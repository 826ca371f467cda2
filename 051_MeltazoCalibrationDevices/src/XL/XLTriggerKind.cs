/*
 * Trigger modes. None is 0, and the other three take 1 to 3 implicitly.
 */
namespace Meltazo.Calibration.Devices.XL
{
    public enum XLTriggerKind
    {
        None = 0,
        Slow,
        Fast,
        Double
    }
}
