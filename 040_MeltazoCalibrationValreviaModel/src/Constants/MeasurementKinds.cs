namespace Meltazo.Calibration.Valrevia.Model.Constants
{
    /// <summary>
    /// Known Measurement Kinds
    /// </summary>
    public static class MeasurementKinds
    {
        /// <summary>
        /// Linear Kind
        /// </summary>
        public const string Linear = "Linear";
        /// <summary>
        /// Angular Kind
        /// </summary>
        public const string Angular = "Angular";
        /// <summary>
        /// StraightnessShort Kind
        /// </summary>
        public const string StraightnessShort = "StraightnessShort";
        /// <summary>
        /// StraightnessLong Kind
        /// </summary>
        public const string StraightnessLong = "StraightnessLong";
        /// <summary>
        /// StraightnessAny Kind
        /// </summary>
        public const string StraightnessAny = "StraightnessAny";
        /// <summary>
        /// 6DoF Kind
        /// </summary>
        public const string SixDoF = "SixDoF";
    }
}
