/*
 * Creates set_units_to_inches with no arguments and records INCHES under the Units reference, so
 * its template lines are copied unformatted apart from placeholder substitution.
 */
using Meltazo.Calibration.Tamhini.Parser;

namespace Meltazo.Calibration.Tamhini.IntermediateCode.Instructions
{
    public class SetUnitsAsInches : Instruction
    {
        public SetUnitsAsInches(ReferencesService referencesService)
            : base(KnownInstructions.SetTargetUnitsAsInches)
        {
            Validation.NotNull(referencesService, "referencesService");

            referencesService.AddOrUpdateReference(KnownProgramReferences.Units, "INCHES");
        }
    }
}
