/*
 * Builds the pendulum calibration program. GenerateProgram wraps the input in one TemplateModel
 * and gives that same model to an AutomaticSignDetector through its Session. It then passes the
 * model, the detector and an IncludeWarningText writer to a PendulumSequence through that
 * sequence's Session. The sequence renders the intermediate text, and the text is mapped to the
 * controller's instruction set. InputSpecifications must be set before Validate or GenerateProgram
 * runs, and the owning service sets both properties and calls Validate first.
 */
using System;
using System.Collections.Generic;
using Meltazo.Calibration.Tamhini;
using Meltazo.Calibration.Tamhini.IntermediateCode;
using Meltazo.Calibration.Tamhini.Model;
using CartoModule.Xm60;
using CartoModule.WarningText;

namespace CartoModule.Pendulum
{
    internal class PendulumProgramGenerator : IProgramGenerator
    {
        public InstructionSetMapper ControllerMapper { get; set; }
        
        public PartProgramInput InputSpecifications { get; set; }

        public string IntermediateCode { get; private set; }

        public string Name { get; private set; }

        public PendulumProgramGenerator()
        {
            this.Name = "Pendulum";
        }
        
        public string GenerateProgram()
        {
            var templateModel = new TemplateModel(InputSpecifications);
            var automaticSignDetector = new AutomaticSignDetector();
            automaticSignDetector.Session = new Dictionary<string, object>();
            automaticSignDetector.Session.Add("TemplateModel", templateModel);
            // Initialize reads the model back out of Session, so the entry must be added before
            // this call; the detector's text is only rendered later, from inside the sequence's
            // TransformText.
            automaticSignDetector.Initialize();

            var warningText = new IncludeWarningText();
            
            var sequence = new PendulumSequence();
            sequence.Session = new Dictionary<string, object>();
            sequence.Session.Add("TemplateModel", templateModel);
            sequence.Session.Add("AutomaticSignDetector", automaticSignDetector);
            sequence.Session.Add("WarningTextWriter", warningText);
            sequence.Initialize();
            
            // The untranslated text is kept so IntermediateCode still shows it after the
            // controller-specific output is returned.
            IntermediateCode = sequence.TransformText();

            return ControllerTranslationService.MapInstructionSet(IntermediateCode, ControllerMapper);
        }

        public void Validate()
        {
            if (InputSpecifications.NumberOfRuns == 0)
            {
                throw new InvalidOperationException("Number of runs cannot be zero.");
            }

            // The sequence indexes TargetPositions[0] with no check of its own, so this is the
            // check that stops GenerateProgram failing with an index error on an empty list.
            if (InputSpecifications.TargetPositions.Count == 0)
            {
                throw new InvalidOperationException("No targets found.");
            }

            if (string.IsNullOrEmpty(InputSpecifications.AxisUnderTest))
            {
                throw new InvalidOperationException("Axis under test is not specified.");
            }
        }
    }
}
