/*
 * Unit names as string constants; PartProgramInput defaults to Millimetres.
 */
namespace Meltazo.Calibration.Tamhini.Model
{
    public static class TargetUnit
    {
        public const string Millimetres = "millimetres";
        public const string Inches = "inches";
    }
}
