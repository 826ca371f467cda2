using Meltazo.Calibration.Jalvifen.Properties;
using System.Diagnostics.CodeAnalysis;

namespace Meltazo.Calibration.Jalvifen.Models
{
    /// <summary>
    /// A model class that represents the trigger setttings.
    /// </summary>
    public class TriggerSettings
    {
        /// <summary>
        /// Returns a copy of the default values for triggering
        /// </summary>
        public static TriggerSettings Default
        {
            // Builds a fresh instance on every read, so callers may change the result without
            // touching the stored application settings.
            get
            {

                // TriggerLimit is not taken from the settings and stays at zero in the default.
                TriggerSettings defaultTriggerSettings = new TriggerSettings
                {
                    TriggerDwell = Settings.Default.TriggerDwell,
                    TriggerMode = Settings.Default.TriggerMode,
                    TriggerStability = Settings.Default.TriggerStability,
                    TriggerWidth = Settings.Default.TriggerWidth,
                    TriggerPeriod = Settings.Default.TriggerPeriod
                };
                return defaultTriggerSettings;
            }
        }

        /// <summary>
        /// Gets or sets the trigger modes.
        /// </summary>
        public string TriggerMode { get; set; }
        /// <summary>
        /// Gets or sets the trigger widths.
        /// </summary>
        public double TriggerWidth { get; set; }
        /// <summary>
        /// Gets or sets the trigger stability.
        /// </summary>
        public double TriggerStability { get; set; }
        /// <summary>
        /// Gets or sets the trigger dwell.
        /// </summary>
        public double TriggerDwell { get; set; }
        /// <summary>
        /// Gets or sets the trigger limit.
        /// </summary>
        public double TriggerLimit { get; set; }
        /// <summary>
        /// Gets or sets the trigger period.
        /// </summary>
        public double TriggerPeriod { get; set; }
        
        /// <summary>
        /// Creates a new instance of the TriggerSettings class
        /// </summary>
        public TriggerSettings()
        {
        }

        /// <summary>
        /// Creates a new instance of the trigger settings class.
        /// </summary>
        /// <param name="settings">The settings to copy from</param>
        [SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods", MessageId = "0")]
        public TriggerSettings(TriggerSettings settings)
        {
            // Copies every field, including TriggerLimit, so a copy of Default also carries a zero
            // limit.
            Guard.ArgumentNotNull(settings, "settings");
            TriggerDwell = settings.TriggerDwell;
            TriggerLimit = settings.TriggerLimit;
            TriggerMode = settings.TriggerMode;
            TriggerStability = settings.TriggerStability;
            TriggerWidth = settings.TriggerWidth;
            TriggerPeriod = settings.TriggerPeriod;
        }
    }
}
