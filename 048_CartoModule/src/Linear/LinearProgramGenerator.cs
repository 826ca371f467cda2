/*
 * Turns a PartProgramInput into a controller part program for a linear run. One TemplateModel
 * built from the input is handed to both the sign-detection template and the LinearSequence
 * template. The sequence renders intermediate-language text, which is then mapped through
 * ControllerMapper. InputSpecifications and ControllerMapper must be set first, and
 * GenerateProgram does not call Validate.
 */
using System;
using System.Collections.Generic;
using Meltazo.Calibration.Tamhini;
using Meltazo.Calibration.Tamhini.IntermediateCode;
using Meltazo.Calibration.Tamhini.Model;

namespace CartoModule.Linear {
    public class LinearProgramGenerator : IProgramGenerator {

        public InstructionSetMapper ControllerMapper { get; set; }

        public PartProgramInput InputSpecifications { get; set; }

        public string IntermediateCode { get; private set; }

        public string Name { get; private set; }


        public LinearProgramGenerator() {
            Name = "Linear";
        }

        public string GenerateProgram() {
            TemplateModel templateModel = new TemplateModel(this.InputSpecifications);
            CartoModule.Xm60.AutomaticSignDetector automaticSignDetectionGenerator = new CartoModule.Xm60.AutomaticSignDetector();
            automaticSignDetectionGenerator.Session = new Dictionary<string, Object>();
            automaticSignDetectionGenerator.Session.Add("TemplateModel", templateModel);
            automaticSignDetectionGenerator.Initialize();

            CartoModule.WarningText.IncludeWarningText warningGenerator = new CartoModule.WarningText.IncludeWarningText();
            LinearSequence templateGenerator = new LinearSequence();
            // These keys must match the names LinearSequence.Initialize looks up; for a missing
            // key it falls back on CallContext logical data, so the field may stay null.
            templateGenerator.Session = new Dictionary<string, Object>();
            templateGenerator.Session.Add("TemplateModel", templateModel);
            templateGenerator.Session.Add("AutomaticSignDetector", automaticSignDetectionGenerator);
            templateGenerator.Session.Add("WarningTextWriter", warningGenerator);
            // Initialize copies the session entries into fields, so it has to run before
            // TransformText.
            templateGenerator.Initialize();
            this.IntermediateCode = templateGenerator.TransformText();

            return ControllerTranslationService.MapInstructionSet(IntermediateCode, this.ControllerMapper);
        }

        public void Validate() {
            // Any one of no targets, zero runs, or a null or empty axis fails with the same
            // message.
            if(this.InputSpecifications.TargetPositions.Count == 0 ||
                this.InputSpecifications.NumberOfRuns == 0 ||
                String.IsNullOrEmpty(this.InputSpecifications.AxisUnderTest)) {
                throw new InvalidOperationException("Minimum specifications not found");
            }
        }
    }
}
