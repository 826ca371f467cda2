/*
 * Produces a pilgrim-style part program with the same pipeline as the linear generator. A single
 * TemplateModel from InputSpecifications is shared by the sign-detection template and
 * PilgrimSequence through their Session dictionaries. The rendered intermediate text is kept in
 * IntermediateCode and then mapped to the controller through ControllerMapper. Validate is
 * separate and reports the first unmet requirement.
 */
using System.Collections.Generic;
using Meltazo.Calibration.Tamhini;
using Meltazo.Calibration.Tamhini.IntermediateCode;
using Meltazo.Calibration.Tamhini.Model;
using System;

namespace CartoModule.Pilgrim {
    public class PilgrimProgramGenerator : IProgramGenerator {

        public PilgrimProgramGenerator() {
            Name = "Pilgrim";
        }
        public InstructionSetMapper ControllerMapper { get; set; }

        public PartProgramInput InputSpecifications { get; set; }

        public string IntermediateCode { get; private set; }

        public string Name { get; private set; }

        public string GenerateProgram() {
            TemplateModel templateModel = new TemplateModel(this.InputSpecifications);
            CartoModule.Xm60.AutomaticSignDetector automaticSignDetectionGenerator = new CartoModule.Xm60.AutomaticSignDetector();
            automaticSignDetectionGenerator.Session = new Dictionary<string, Object>();
            automaticSignDetectionGenerator.Session.Add("TemplateModel", templateModel);
            automaticSignDetectionGenerator.Initialize();

            CartoModule.WarningText.IncludeWarningText warningGenerator = new CartoModule.WarningText.IncludeWarningText();
            // PilgrimSequence.Initialize reads these three keys, falling back on CallContext
            // logical data when a key is absent.
            PilgrimSequence templateGenerator = new PilgrimSequence();
            templateGenerator.Session = new Dictionary<string, Object>();
            templateGenerator.Session.Add("TemplateModel", templateModel);
            templateGenerator.Session.Add("AutomaticSignDetector", automaticSignDetectionGenerator);
            templateGenerator.Session.Add("WarningTextWriter", warningGenerator);
            templateGenerator.Initialize();
            // IntermediateCode keeps the untranslated text so it can be inspected after the call.
            IntermediateCode = templateGenerator.TransformText();

            return ControllerTranslationService.MapInstructionSet(IntermediateCode, ControllerMapper);

        }

        public void Validate() {
            // Checks run in the order runs, targets, axis, each with its own message, so an input
            // missing several things reports only the first in that order.
            if(this.InputSpecifications.NumberOfRuns == 0) {
                throw new InvalidOperationException("Number of runs cannot be zero.");
            }
            if(this.InputSpecifications.TargetPositions.Count == 0) {
                throw new InvalidOperationException("No targets found.");
            }
            if(String.IsNullOrEmpty(this.InputSpecifications.AxisUnderTest)) {
                throw new InvalidOperationException("Axis under test is not specified.");
            }
        }
    }
}
