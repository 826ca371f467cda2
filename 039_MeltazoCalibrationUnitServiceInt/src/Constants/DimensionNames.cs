namespace Meltazo.Calibration.UnitService.Interface.Constants
{
    /// <summary>
    /// Dimension name constants
    /// </summary>
    public class DimensionNames
    {
        /// <summary>
        /// Dimension name for Length
        /// </summary>
        public const string Length = "UT_LENGTH";

        /// <summary>
        /// Dimension name for Length (mm)
        /// </summary>
        public const string LengthMM = "UT_LENGTH_MM";

        /// <summary>
        /// Dimension name for Errors
        /// </summary>
        public const string ErrorLength = "UT_LENGTH_UM";

        /// <summary>
        /// Dimension name for Feedrates
        /// </summary>
        public const string Feedrate = "UT_FEEDRATE";

        /// <summary>
        /// Dimension name for Squareness
        /// </summary>
        public const string Squareness = "UT_SQUARENESS";

        /// <summary>
        /// Dimension name for Servo Mismatch
        /// </summary>
        public const string ServoMismatch = "UT_SERVO_MISMATCH";

        /// <summary>
        /// Dimension name for Scaling Error
        /// </summary>
        public const string ScalingError = "UT_SCALE_ERROR";

        /// <summary>
        /// Dimension name for Expansion Coefficient
        /// </summary>
        public const string ExpansionCoefficient = "UT_EXPANSION_COEFF";

        /// <summary>
        /// Dimension name for Angle
        /// </summary>
        public const string Angle = "UT_ANGLE";

        /// <summary>
        /// Dimension name for Frequency
        /// </summary>
        public const string Frequency = "UT_FREQUENCY";

        /// <summary>
        /// Dimension name for Time
        /// </summary>
        public const string Time = "UT_TIME";

        /// <summary>
        /// Dimension name for Temperature
        /// </summary>
        public const string Temperature = "UT_TEMPERATURE";

        /// <summary>
        /// Dimension name for Pressure
        /// </summary>
        public const string Pressure = "UT_PRESSURE";

        /// <summary>
        /// Dimension name for Humdity
        /// </summary>
        public const string Humidity = "UT_HUMIDITY";

        /// <summary>
        /// Dimension name for Angular Feedrate
        /// </summary>
        public const string AngularFeedrate = "UT_ANGULAR_FEEDRATE";

        /// <summary>
        /// Dimension name for Target Position
        /// </summary>
        public const string TargetPosition = "UT_POSITION";
    }
}
