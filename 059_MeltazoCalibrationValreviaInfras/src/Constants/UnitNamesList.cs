using System.Diagnostics.CodeAnalysis;
using Meltazo.Calibration.Sensors;

namespace Meltazo.Calibration.Valrevia.Infrastructure.Constants
{
    /// <summary>
    /// Contains constants for unit names.
    /// </summary>
    [ExcludeFromCodeCoverage]
    public class UnitNamesList : UnitNames
    {
        /// <summary>
        /// UnitNamesList - Degrees
        /// </summary>
        public const string Degrees = "degrees";

        /// <summary>
        /// UnitNamesList - Arcseconds
        /// </summary>
        public const string Arcseconds = "arcseconds";

        /// <summary>
        /// UnitNamesList - ArcsecondsSquareness
        /// </summary>
        public const string ArcsecondsSquareness = "arc_seconds";

        /// <summary>
        /// UnitNamesList - DegreesPerMinute
        /// </summary>
        public const string DegreesPerMinute = "degrees_per_minute";

        public const string DegreesPerSecond = "degrees_per_second";

        /// <summary>
        /// UnitNamesList - Inches
        /// </summary>
        public const string Inches = "inches";

        /// <summary>
        /// UnitNamesList - Metres
        /// </summary>
        public const string Metres = "metres";

        /// <summary>
        /// UnitNamesList - Millibar
        /// </summary>
        public const string Millibar = "millibar";

        /// <summary>
        /// UnitNamesList - Millimetres
        /// </summary>
        public const string Millimetres = "millimetres";

        /// <summary>
        /// UnitNamesList - Micrometres
        /// </summary>
        public const string Micrometres = "micrometres";

        /// <summary>
        /// UnitNamesList - Milliradians
        /// </summary>
        public const string Milliradians = "milliradians";

        /// <summary>
        /// UnitNamesList - Radians
        /// </summary>
        public const string Radians = "radians";

        /// <summary>
        /// UnitNamesList - Seconds
        /// </summary>
        public const string Seconds = "seconds";

        /// <summary>
        /// UnitNamesList - Millimetres per minute
        /// </summary>
        public const string MmPerMinute = "millimetres_per_minute";

        /// <summary>
        /// UnitNamesList - Microns per metre
        /// </summary>
        public const string MicronsPerMetre = "microns_per_metre";

        /// <summary>
        /// UnitNamesList - Inches per inch
        /// </summary>
        public const string InchesPerInch = "inches_per_inch";

        /// <summary>
        /// UnitNamesList - Kilo pascal
        /// </summary>
        public const string KiloPascal = "KiloPascal";

        /// <summary>
        /// UnitNamesList - Ppm per degrees C
        /// </summary>
        public const string PpmPerDegreesC = "ppm_per_degrees_C";

        /// <summary>
        /// UnitNamesList - Target_Position_Number
        /// </summary>
        public const string TargetPosition = "Target_Position_Number";

        /// <summary>
        /// UnitNamesList - hertz
        /// </summary>
        public const string Hertz = "hertz";

        /// <summary>
        /// Protected, not private, so the class can still be derived from.
        /// </summary>
        protected UnitNamesList()
        {
        }
    }
}
