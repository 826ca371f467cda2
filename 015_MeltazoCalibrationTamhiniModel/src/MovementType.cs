/*
 * Absolute or incremental movement; PartProgramInput defaults to Absolute.
 */
namespace Meltazo.Calibration.Tamhini.Model
{
    public enum MovementType
    {
        Absolute,
        Incremental,
    }
}
