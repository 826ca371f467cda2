/*
 * Declares generation of a program string from part-program input and an instruction-set mapper,
 * plus an intermediate-code string.
 */
using Meltazo.Calibration.Tamhini.IntermediateCode;
using Meltazo.Calibration.Tamhini.Model;

namespace Meltazo.Calibration.Tamhini
{
    public interface IPartProgramGenerationService
    {
        string IntermediateCode { get; }

        string GenerateProgram(PartProgramInput specifications, InstructionSetMapper controllerMapper);
    }
}
