using Meltazo.Calibration.Tamhini.IntermediateCode;
using Meltazo.Calibration.Tamhini.Model;

namespace CartoModule
{
    /// <summary>
    /// Program generator interface
    /// </summary>
    public interface IProgramGenerator
    {
        /// <summary>
        /// Controller mapper to be used for the instruction set
        /// </summary>
        InstructionSetMapper ControllerMapper { get; set; }

        /// <summary>
        /// Input parameter specifications
        /// </summary>
        PartProgramInput InputSpecifications { get; set; }

        /// <summary>
        /// Module name
        /// </summary>
        string Name { get; }

        /// <summary>
        /// Intermediate code
        /// </summary>
        string IntermediateCode { get; }

        /// <summary>
        /// Generate program
        /// </summary>
        string GenerateProgram();

        /// <summary>
        /// Validate input specifications
        /// </summary>
        void Validate();
    }
}
