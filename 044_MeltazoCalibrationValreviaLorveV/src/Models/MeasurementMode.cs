/*
 * Measurement modes with explicit values: linear, angular, and short or long straightness.
 */
namespace Meltazo.Calibration.Valrevia.LorveVik.Models
{
    public enum MeasurementMode
    {
        Linear = 0x0,
        Angular = 0x1,
        StraightnessShort = 2,
        StraightnessLong = 3
    }
}
