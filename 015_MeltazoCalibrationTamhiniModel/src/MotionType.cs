/*
 * Motion kinds, linear or dwell; PartProgramInput defaults to Linear.
 */
namespace Meltazo.Calibration.Tamhini.Model
{
    public enum MotionType
    {
        Linear,
        Dwell
    }
}
