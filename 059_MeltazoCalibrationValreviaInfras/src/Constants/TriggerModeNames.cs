using System.Diagnostics.CodeAnalysis;

namespace Meltazo.Calibration.Valrevia.Infrastructure.Constants
{
    [ExcludeFromCodeCoverage]
    public class TriggerModeNames
    {
        /// <summary>
        /// The private constructor stops instances from being made; the class only holds constants.
        /// </summary>
        private TriggerModeNames()
        {
            // private constructor to prevent class from being created
        }

        /// <summary>
        /// TriggerModeNames - Manual
        /// </summary>
        public const string Manual = "Manual";

        /// <summary>
        /// TriggerModeNames - TargetStability
        /// </summary>
        public const string TargetStability = "TargetStability";

        /// <summary>
        /// TriggerModeNames - Automatic
        /// </summary>
        public const string Automatic = "Automatic";

        /// <summary>
        /// TriggerModeNames - SemiAutomatic
        /// </summary>
        public const string SemiAutomatic = "SemiAutomatic";
    }
}
