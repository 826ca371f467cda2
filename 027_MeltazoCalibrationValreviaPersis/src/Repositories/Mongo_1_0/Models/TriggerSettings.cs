/*
 * Holds trigger parameters for a test and supports copying and building a default set from
 * application settings.
 */
namespace Meltazo.Calibration.Valrevia.Persistence.Repositories.Mongo_1_0.Models
{
    using Meltazo.Calibration.Valrevia.LorveVik.Properties;
    using Microsoft.Practices.Unity.Utility;

    public class TriggerSettings
    {
        #region Constructors

        public TriggerSettings()
        {
        }

        [System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods", MessageId = "0")]
        public TriggerSettings(TriggerSettings settings)
        {
            // Copies all six properties, including TriggerLimit, so the copy matches its source
            // field for field.
            Guard.ArgumentNotNull(settings, "settings");

            TriggerDwell = settings.TriggerDwell;
            TriggerLimit = settings.TriggerLimit;
            TriggerMode = settings.TriggerMode;
            TriggerStability = settings.TriggerStability;
            TriggerWidth = settings.TriggerWidth;
            TriggerPeriod = settings.TriggerPeriod;
        }

        #endregion

        #region Public members

        /// <summary>
        /// Reads Settings.Default on every access and returns a new instance each time, so a caller
        /// can change the result without affecting other callers or later reads.
        /// </summary>
        public static TriggerSettings Default
        {
            get
            {
                return new TriggerSettings
                {
                    TriggerDwell = Settings.Default.TriggerDwell,
                    TriggerMode = Settings.Default.TriggerMode,
                    TriggerStability = Settings.Default.TriggerStability,
                    TriggerWidth = Settings.Default.TriggerWidth,
                    TriggerPeriod = Settings.Default.TriggerPeriod,
                };
            }
        }

        public double TriggerDwell { get; set; }

        public double TriggerLimit { get; set; }

        public string TriggerMode { get; set; }

        public double TriggerPeriod { get; set; }

        public double TriggerStability { get; set; }

        public double TriggerWidth { get; set; }

        #endregion
    }
}
