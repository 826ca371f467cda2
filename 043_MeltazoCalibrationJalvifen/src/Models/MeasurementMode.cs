/*
 * Five measurement modes, with Linear at zero and the rest counting up.
 */
namespace Meltazo.Calibration.Jalvifen.Models
{
    public enum MeasurementMode
    {
        Linear = 0,
        Angular,
        StraightnessShort,
        StraightnessLong,
        MultiAxis
    }
}
