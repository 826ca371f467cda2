namespace Meltazo.Calibration.Valrevia.LorveVik.Interface
{
    using System;

    /// <summary>UnitNames.</summary>
    public sealed class UnitNames
    {
        #region Public Constants

        /// <summary>Alignment in inches.</summary>
        public const String AlignmentInches = "alignmentInches";

        /// <summary>Alignment in millimetres.</summary>
        public const String AlignmentMillimetres = "alignmentMillimetres";

        /// <summary>Arcsecond angular unit.</summary>
        public const String Arcseconds = "arcseconds";

        /// <summary>Celsius temperature units.</summary>
        public const String Celsius = "Celsius";

        /// <summary>Angles in degrees.</summary>
        public const String Degrees = "targetDegrees";

        /// <summary>Fahrenheit temperature units.</summary>
        public const String Fahrenheit = "Fahrenheit";

        /// <summary>Inches length unit.</summary>
        public const String Inches = "inches";

        /// <summary>Meter unit.</summary>
        public const String Metres = "metres";

        /// <summary>Micrometre measurements.</summary>
        public const String Micrometres = "micrometres";

        /// <summary>Micro-radians angle measurement.</summary>
        public const String Microradians = "microradians";

        /// <summary>Millibar pressure unit (unofficial SI unit).</summary>
        public const String Millibar = "millibar";

        /// <summary>Millimetre measurements.</summary>
        public const String Millimetres = "millimetres";

        /// <summary>Milli-radians angle.</summary>
        public const String Milliradians = "milliradians";

        /// <summary>Pascal pressure unit (SI unit).</summary>
        public const String Pascal = "Pascal";

        /// <summary>Parts per million per degree C units.</summary>
        public const String PpmPerDegreeC = "ppm_per_degrees_C";

        /// <summary>Parts per million per degree F units.</summary>
        public const String PpmPerDegreeF = "ppm_per_degrees_F";

        /// <summary>Radians angle.</summary>
        public const String Radians = "radians";

        /// <summary>Relative humidity units.</summary>
        public const String RelativeHumidity = "RelativeHumidity";

        /// <summary>Thou length unit.</summary>
        public const String Thou = "thou";
        #endregion

        #region Constructors

        /// <summary>Prevents a default instance of the <see cref="UnitNames" /> class from being created.</summary>
        private UnitNames()
        {
        }

        #endregion
    }
}
