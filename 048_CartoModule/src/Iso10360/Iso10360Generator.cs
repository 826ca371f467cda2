/*
 * Builds an ISO 10360 part program. One TemplateModel, built from the input specifications, is
 * shared through session dictionaries with an automatic sign detector and with the sequence
 * template. The template renders the intermediate code, which is stored and then mapped to the
 * controller's instruction set. GenerateProgram does not call Validate.
 */
using Meltazo.Calibration.Tamhini;
using Meltazo.Calibration.Tamhini.IntermediateCode;
using Meltazo.Calibration.Tamhini.Model;
using System;
using System.Collections.Generic;
using CartoModule.WarningText;
using CartoModule.Xm60;

namespace CartoModule.Iso10360
{
    public class Iso10360Generator : IProgramGenerator
    {
        #region IProgramGenerator Members

        public InstructionSetMapper ControllerMapper { get; set; }
        public PartProgramInput InputSpecifications { get; set; }
        public string IntermediateCode { get; private set; }

        public string Name { get; private set; }
        #endregion

        public Iso10360Generator()
        {
            Name = "Iso10360";
        }

        public string GenerateProgram()
        {
            var m = new TemplateModel(InputSpecifications);
            // The detector is initialized with the shared model before the sequence, because the
            // sequence renders the detector's text when sign detection is enabled.
            var autoSign = new AutomaticSignDetector();
            autoSign.Session = new Dictionary<string, object>();
            autoSign.Session.Add("TemplateModel", m);
            autoSign.Initialize();
            var warningText = new IncludeWarningText();
            var t = new Iso10360Sequence();
            t.Session = new Dictionary<string, object>();
            t.Session.Add("TemplateModel", m);
            t.Session.Add("AutomaticSignDetector", autoSign);
            t.Session.Add("WarningTextWriter", warningText);
            t.Initialize();
            // The unmapped text is stored first, so it stays readable after mapping.
            this.IntermediateCode = t.TransformText();
            return ControllerTranslationService.MapInstructionSet(this.IntermediateCode, this.ControllerMapper);
        }
        
        public void Validate()
        {
            if (this.InputSpecifications.NumberOfRuns == 0)
            {
                throw new InvalidOperationException("Number of runs cannot be zero.");
            }

            // The sequence starts at the first target and moves to each later one, so two targets
            // give a single measured move.
            if (this.InputSpecifications.TargetPositions.Count < 2)
            {
                throw new InvalidOperationException("Minimum number of targets required for ISO10360 is 2.");
            }

            if (string.IsNullOrEmpty(this.InputSpecifications.AxisUnderTest))
            {
                throw new InvalidOperationException("Axis under test is not specified.");
            }

            if (this.InputSpecifications.IsBidirectional)
            {
                throw new InvalidOperationException("Bidirectional method is not supported in ISO 10360.");
            }
        }
    }
}
