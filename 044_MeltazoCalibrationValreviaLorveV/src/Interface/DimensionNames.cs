namespace Meltazo.Calibration.Valrevia.LorveVik.Interface
{
    using System;

    /// <summary>DimensionNames.</summary>
    public class DimensionNames
    {
        #region Public Constants

        /// <summary>Angle.</summary>
        public const String Angle = "UT_ANGLE";

        /// <summary>Expansion coefficient.</summary>
        public const String ExpansionCoefficient = "UT_EXPANSION_COEFF";

        /// <summary>Feedrate.</summary>
        public const String Feedrate = "UT_FEEDRATE";

        /// <summary>Humidity.</summary>
        public const String Humidity = "UT_HUMIDITY";

        /// <summary>Length.</summary>
        public const String Length = "UT_LENGTH";

        /// <summary>Pressure.</summary>
        public const String Pressure = "UT_PRESSURE";

        /// <summary>Temperature.</summary>
        public const String Temperature = "UT_TEMPERATURE";

        /// <summary>Time.</summary>
        public const String Time = "UT_TIME";
        #endregion

        #region Constructors

        /// <summary>Initializes a new instance of the <see cref="DimensionNames" /> class.</summary>
        protected DimensionNames()
        {
        }
        #endregion
    }
}
