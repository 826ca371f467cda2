/*
 * A named program element that converts itself into a value for a given instruction set.
 */
namespace Meltazo.Calibration.Tamhini.IntermediateCode.Constructs
{
    public interface IProgramIdentifier
    {
        string Name { get; }

        object Convert(InstructionSet instructionSet);
    }
}
