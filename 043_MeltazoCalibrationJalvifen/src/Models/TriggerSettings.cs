using System.ComponentModel.DataAnnotations.Schema;
using System.Diagnostics.CodeAnalysis;

namespace Meltazo.Calibration.Jalvifen.Models
{
    /// <summary>
    /// Details about the trigger, in the same space as the Newall TrigTile.
    /// </summary>
    public class TriggerSettings : Identifiable
    {
        /// <summary>Constructs a new trigger settings.</summary>
        public TriggerSettings()
        {
        }

        /// <summary>
        /// Copies every setting except Id. TriggerLimit is copied in memory only, because it is not
        /// stored.
        /// </summary>
        [SuppressMessage( "Microsoft.Design" , "CA1062:Validate arguments of public methods" , MessageId = "0" )]
        public TriggerSettings( TriggerSettings settings )
        {
            Guard.ArgumentNotNull( settings , "settings" );
            TriggerDwell = settings.TriggerDwell;
            TriggerLimit = settings.TriggerLimit;
            TriggerMode = settings.TriggerMode;
            TriggerStability = settings.TriggerStability;
            TriggerWidth = settings.TriggerWidth;
            TriggerPeriod = settings.TriggerPeriod;
        }

        /// <summary>The trigger mode.</summary>
        public string TriggerMode { get; set; }
        /// <summary>Position Trigger Width specifies the maximum position which noise can vary in order for the test system to trigger a measurement</summary>
        public double TriggerWidth { get; set; }
        /// <summary>When WidthMode is set to Auto, TriggerStability defines the width around a nominal position that is used to trigger a measurement.
        /// This period must be within the dwell period.</summary>
        public double TriggerStability { get; set; }
        /// <summary>How long the movement displacement must be within the configured Position Trigger width to enable a measurement to be taken</summary>
        public double TriggerDwell { get; set; }
        /// <summary>The trigger limit (when Position mode is active). During the EnteringTarget mode the mechanism approaches the target from within the trigger limit.</summary>
        public double TriggerLimit { get; set; }

        /// <summary>
        /// Stored with no further meaning defined in this code.
        /// </summary>
        public double TriggerPeriod { get; set; }
    }
}
