namespace Meltazo.Calibration.Jalvifen.Constants
{
    /// <summary>
    /// Static test failures.
    /// </summary>
    public static class TestFailures
    {
        /// <summary>
        /// Gets the TestFailures_NonOrthogonalSignMoves.
        /// </summary>
        public const string NonOrthogonalSignMoves = "TestFailures_NonOrthogonalSignMoves";

        /// <summary>
        /// Gets the TestFailures_StraightnessMovesNonOrthogonal.
        /// </summary>
        public const string StraightnessMovesNonOrthogonal = "TestFailures_StraightnessMovesNonOrthogonal";

        /// <summary>
        /// Gets the TestFailures_LaserDetached.
        /// </summary>
        public const string LaserDetached = "TestFailures_LaserDetached";
    }
}
