/*
 * Four sequence kinds; PartProgramInput never sets it, so Linear applies.
 */
namespace Meltazo.Calibration.Tamhini.Model
{
    public enum TargetSequenceKind
    {
        Linear,
        Pilgrim,
        Pendulum,
        Iso10360
    }
}
