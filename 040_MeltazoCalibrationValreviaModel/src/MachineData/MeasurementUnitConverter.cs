namespace Meltazo.Calibration.Valrevia.Model.MachineData
{
    /// <summary>
    /// Precision constants of measurement values.
    /// </summary>
    public static class MeasurementUnitConverter
    {
        /// <summary>A precision of no decimal places.</summary>
        public const int ZERO_PLACES = 0;
    }

    /// <summary>
    /// Keys of the test parameters of point to point results.
    /// </summary>
    public static class CommonPointToPointResult
    {
        /// <summary>The test parameter holding the number of decimal places of the results.</summary>
        public const string tpLblResultsPrecision = "LblResultsPrecision";
    }
}
