/*
 * Feedrate unit choices; units per minute is the only member.
 */
namespace Meltazo.Calibration.Tamhini.Model
{
    public enum FeedrateUnit
    {
        UnitsPerMinute,
    }
}
