/*
 * Creates set_units_to_mm with no arguments, storing MM under the Units reference and overwriting
 * any value an earlier units instruction stored there.
 */
using Meltazo.Calibration.Tamhini.Parser;

namespace Meltazo.Calibration.Tamhini.IntermediateCode.Instructions
{
    public class SetUnitsAsMillimetres : Instruction
    {
        public SetUnitsAsMillimetres(ReferencesService referencesService)
            : base(KnownInstructions.SetTargetUnitsAsMillimetres)
        {
            Validation.NotNull(referencesService, "referencesService");

            referencesService.AddOrUpdateReference(KnownProgramReferences.Units, "MM");
        }
    }
}
