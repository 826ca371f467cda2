namespace Meltazo.Calibration.Valrevia.LorveVik.Models
{
    using System;
    using System.Diagnostics.CodeAnalysis;
    using Meltazo.Calibration.Valrevia.LorveVik.Properties;
    using Microsoft.Practices.Unity.Utility;

    /// <summary>TriggerSettings.</summary>
    /// <seealso cref="Meltazo.Calibration.Valrevia.LorveVik.Models.Identifiable" />
    public class TriggerSettings : Identifiable
    {
        /// <summary>Initializes a new instance of the <see cref="TriggerSettings" /> class.</summary>
        public TriggerSettings()
        {
        }

        /// <summary>Initializes a new instance of the <see cref="TriggerSettings" /> class.</summary>
        /// <param name="settings">The settings.</param>
        [SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods", MessageId = "0")]
        public TriggerSettings(TriggerSettings settings)
        {
            // Throws ArgumentNullException on a null source; the identity is not copied, so each
            // copy is a new record.
            Guard.ArgumentNotNull(settings, "settings");
            this.TriggerDwell = settings.TriggerDwell;
            this.TriggerLimit = settings.TriggerLimit;
            this.TriggerMode = settings.TriggerMode;
            this.TriggerStability = settings.TriggerStability;
            this.TriggerWidth = settings.TriggerWidth;
            this.TriggerPeriod = settings.TriggerPeriod;
        }

        /// <summary>Gets the default.</summary>
        /// <value>The default.</value>
        public static TriggerSettings Default
        {
            get
            {
                // A new instance is built on each call from application settings, so callers may
                // change it without affecting later defaults. TriggerLimit is not set here and
                // stays at zero.
                return new TriggerSettings
                {
                    TriggerDwell = Settings.Default.TriggerDwell,
                    TriggerMode = Settings.Default.TriggerMode,
                    TriggerStability = Settings.Default.TriggerStability,
                    TriggerWidth = Settings.Default.TriggerWidth,
                    TriggerPeriod  = Settings.Default.TriggerPeriod
                };
            }
        }

        /// <summary>Gets or sets the trigger dwell.</summary>
        /// <value>The trigger dwell.</value>
        public double TriggerDwell { get; set; }

        /// <summary>Gets or sets the trigger limit.</summary>
        /// <value>The trigger limit.</value>
        public double TriggerLimit { get; set; }

        /// <summary>Gets or sets the trigger mode.</summary>
        /// <value>The trigger mode.</value>
        public String TriggerMode { get; set; }

        /// <summary>Gets or sets the trigger period.</summary>
        /// <value>The trigger period.</value>
        public double TriggerPeriod { get; set; }

        /// <summary>Gets or sets the trigger stability.</summary>
        /// <value>The trigger stability.</value>
        public double TriggerStability { get; set; }

        /// <summary>Gets or sets the trigger width.</summary>
        /// <value>The trigger width.</value>
        public double TriggerWidth { get; set; }
    }
}
