using System;
using System.Collections.Generic;
using System.Diagnostics.CodeAnalysis;
using Meltazo.Calibration.Tamhini;
using Meltazo.Calibration.Tamhini.IntermediateCode;
using Meltazo.Calibration.Tamhini.Model;
using CartoModule.Linear;
using CartoModule.Pendulum;
using CartoModule.Iso10360;
using CartoModule.Pilgrim;

namespace CartoModule
{
/// <summary>
/// A program generation service that is able to create calibration programs.
/// </summary>
public class CartoPartProgramGenerationService : IPartProgramGenerationService
{
    /// <summary>
    /// Holds the intermediate code of the most recent GenerateProgram call only; it stays null
    /// until a supported sequence has been generated, and each later call overwrites it.
    /// </summary>
    private string m_intermediateCode;

    private readonly IDictionary<TargetSequenceKind, IProgramGenerator> m_programGenerators;

    /// <summary>
    /// Initializes a new instance of the <see cref="CartoPartProgramGenerationService"/> class.
    /// </summary>
    public CartoPartProgramGenerationService()
    {
        // One generator instance per sequence kind is shared by every call, so each call reassigns
        // its inputs before use and concurrent calls on one service would overwrite each other's
        // inputs.
        m_programGenerators = new Dictionary<TargetSequenceKind, IProgramGenerator>();
        m_programGenerators.Add(TargetSequenceKind.Linear, new LinearProgramGenerator());
        m_programGenerators.Add(TargetSequenceKind.Iso10360, new Iso10360Generator());
        m_programGenerators.Add(TargetSequenceKind.Pendulum, new PendulumProgramGenerator());
        m_programGenerators.Add(TargetSequenceKind.Pilgrim, new PilgrimProgramGenerator());
    }
    
    /// <summary>
    /// Generates the partprogram based on the given partprogram specification.
    /// </summary>
    /// <param name="specifications">The specifications.</param>
    /// <param name="controllerMapper">The controller mapper.</param>
    /// <returns>A generated part program.</returns>
    [SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods", MessageId = "0")]
    public string GenerateProgram(PartProgramInput specifications, InstructionSetMapper controllerMapper)
    {
        Validation.NotNull(specifications, "specifications");
        Validation.NotNull(controllerMapper, "controllerMapper");
        var programCode = string.Empty;
        
        if (m_programGenerators.ContainsKey(specifications.TargetSequenceKind))
        {
            IProgramGenerator program = m_programGenerators[specifications.TargetSequenceKind];
            // Inputs must be set before Validate, because the generator validates its own
            // InputSpecifications property rather than arguments.
            program.InputSpecifications = specifications;
            program.ControllerMapper = controllerMapper;

            // Validation runs before generation so an invalid specification throws before any text
            // is produced and before IntermediateCode is replaced.
            program.Validate();

            programCode = program.GenerateProgram();
            m_intermediateCode = program.IntermediateCode;
        }
        else
        {
            // Kinds with no registered generator fail here instead of returning an empty program.
            throw new InvalidOperationException("The target sequence: " + specifications.TargetSequenceKind + " is not supported");
        }
        
        return programCode;
    }

    /// <summary>
    /// Gets a textual representation of the program in the intermediate language.
    /// </summary>
    public string IntermediateCode
    {
        get { return m_intermediateCode; }
    }
   }
}
