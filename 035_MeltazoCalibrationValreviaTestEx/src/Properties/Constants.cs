namespace Meltazo.Calibration.Valrevia.TestExplorer.Properties
{
    /// <summary>
    /// Property names that the test explorer toolbar raises for its commands.
    /// </summary>
    internal static class Constants
    {
        public const string CompareCommand = "CompareCommand";

        public const string ZeroPointOffset = "ZeroPointOffset";
    }

    /// <summary>
    /// Kinds and data keys of the test explorer's navigation nodes.
    /// </summary>
    internal static class KeyConstants
    {
        public const string Env = "Env";

        public const string Environment = "Environment";

        public const string Measurements = "Measurements";
    }
}
