/*
 * Reference keys written by instruction constructors and matched by the {{Key}} placeholders in
 * instruction-set templates.
 */
namespace Meltazo.Calibration.Tamhini.IntermediateCode
{
    public static class KnownProgramReferences
    {
        public const string PartProgramId = "PartProgramId";

        public const string Feedrate = "Feedrate";

        public const string Units = "Units";
    }
}
