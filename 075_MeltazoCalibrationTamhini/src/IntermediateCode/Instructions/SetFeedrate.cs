/*
 * Creates a set_feedrate instruction whose value becomes argument {0`}` and is also stored under
 * the Feedrate reference, replacing any earlier value, so {{Feedrate}} placeholders resolve to it.
 */
using Meltazo.Calibration.Tamhini.Parser;

namespace Meltazo.Calibration.Tamhini.IntermediateCode.Instructions
{
    public class SetFeedrate : Instruction
    {
        public SetFeedrate(object feedrate, ReferencesService referencesService)
            : base(KnownInstructions.SetFeedrate)
        {
            Validation.NotNull(referencesService, "referencesService");

            referencesService.AddOrUpdateReference(KnownProgramReferences.Feedrate, feedrate);

            Arguments.Add(feedrate);
        }
    }
}
