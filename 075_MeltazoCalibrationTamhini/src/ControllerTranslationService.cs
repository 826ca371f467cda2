namespace Meltazo.Calibration.Tamhini
{
    using Parser;

    /// <summary>
    /// Contains helper functions to help map instructions.
    /// </summary>
    public static class ControllerTranslationService
    {
        /// <summary>
        /// Parses intermediate code and returns mapped instructions based on the controller being used.
        /// </summary>
        /// <param name="intermediateCode">The intermediate code.</param>
        /// <param name="controllerMapper">The controller mapper.</param>
        /// <returns>Parsed instructions in corresponding format for specific controller.</returns>
        public static string MapInstructionSet(string intermediateCode, IntermediateCode.InstructionSetMapper controllerMapper)
        {
            // Both checks run before any parsing, so an empty program or a missing mapper fails
            // with an argument exception instead of a parse error.
            Validation.StringNotEmptyOrNull(intermediateCode, "intermediateCode");
            Validation.NotNull(controllerMapper, "controllerMapper");
            IntermediateCodeParser parser = new IntermediateCodeParser();
            // A new parser per call keeps labels and variables from an earlier program out of this
            // one.
            return parser.Parse(intermediateCode).Translate(controllerMapper.Current);
        }
    }
}
