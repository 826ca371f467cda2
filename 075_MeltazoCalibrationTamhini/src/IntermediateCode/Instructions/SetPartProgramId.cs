/*
 * Creates a set_part_program_id instruction whose id becomes argument {0}. The id is also stored
 * under the PartProgramId reference, overwriting any earlier id, for {{PartProgramId}}
 * placeholders.
 */
using Meltazo.Calibration.Tamhini.Parser;

namespace Meltazo.Calibration.Tamhini.IntermediateCode.Instructions
{
    public class SetPartProgramId : Instruction
    {
        public SetPartProgramId(object id, ReferencesService referencesService)
            : base(KnownInstructions.SetPartProgramId)
        {
            Validation.NotNull(referencesService, "referencesService");

            referencesService.AddOrUpdateReference(KnownProgramReferences.PartProgramId, id);

            Arguments.Add(id);
        }
    }
}
