/*
 * Adds unit name strings to those inherited from Sensors.UnitNames, all reachable through this
 * derived type. Separately, DimensionNames holds dimension identifiers, each prefixed "UT_". Both
 * types hold only constants and are never instantiated directly.
 */
using System;

namespace Meltazo.Calibration.Jalvifen.Constants
{
    /// <summary>
    /// Constants for unit catalog item extensions.
    /// </summary>
    public sealed class UnitNames : Sensors.UnitNames
    {
        public const String Arcseconds = "arcseconds";
        public const String Milliradians = "milliradians";
        public const String Microradians = "microradians";
        public const String MillimetresPerMetre = "millimetresPerMetre";
        public const String MicrometresPerMetre = "micrometresPerMetre";
        /// <summary>
        /// The field is named Degrees, but its stored string is "targetDegrees".
        /// </summary>
        public const String Degrees = "targetDegrees";

        public const String Millimetres = "millimetres";
        public const String Micrometres = "micrometres";
        public const String Inches = "inches";
        public const String Thou = "thou";

        public const String AlignmentMillimetres = "alignmentMillimetres";
        public const String AlignmentInches = "alignmentInches";


        public const String Fahrenheit = "Fahrenheit";
        public const String Millibar = "millibar";

        public const String PpmPerDegreeC = "ppm_per_degrees_C";
        public const String PpmPerDegreeF = "ppm_per_degrees_F";

        /// <summary>
        /// The private constructor on this sealed type blocks both instances and further
        /// subclasses.
        /// </summary>
        private UnitNames()
        {
        }
    }

    /// <summary>
    /// Constants for unit catalog dimension.
    /// </summary>
    [System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Design", "CA1053:StaticHolderTypesShouldNotHaveConstructors")]
    public class DimensionNames
    {
        public const String Length = "UT_LENGTH";
        public const String Time = "UT_TIME";
        public const String Angle = "UT_ANGLE";
        public const String Pressure = "UT_PRESSURE";
        public const String Temperature = "UT_TEMPERATURE";
        public const String Humidity = "UT_HUMIDITY";
        public const String Feedrate = "UT_FEEDRATE";
        public const String ExpansionCoefficient = "UT_EXPANSION_COEFF";

        /// <summary>
        /// The protected constructor lets other types derive from DimensionNames while still
        /// blocking direct instances.
        /// </summary>
        protected DimensionNames() { }
    }
}
