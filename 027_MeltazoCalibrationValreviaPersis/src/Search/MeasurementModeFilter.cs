using Meltazo.Calibration.Valrevia.Infrastructure.DataAccess;
using Meltazo.Calibration.Valrevia.Model.Library;

namespace Meltazo.Calibration.Valrevia.Persistence.Search
{
    /// <summary>
    /// The measurement mode filter.
    /// </summary>
    public class MeasurementModeFilter : TextFilterBase
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="MeasurementModeFilter"/> class. 
        /// </summary>
        /// <param name="measurementMode">
        /// The measurement mode.
        /// </param>
        public MeasurementModeFilter(string measurementMode)
            : base(measurementMode)
        {
        }

        /// <summary>
        /// Applies the filter. 
        /// </summary>
        /// <param name="header">
        /// The header to filter on. 
        /// </param>
        /// <returns></returns>
        public override bool Filter(SearchableTestHeader header)
        {
            // No mode text means no constraint on measurement mode.
            if (string.IsNullOrWhiteSpace(Text))
            {
                return true;
            }

            // "rapid" is treated as a group: it also matches the AutomaticRapid and StepRapid
            // modes as well as Rapid itself.
            if (Text == "rapid")
            {
                if (header.MeasurementMode.ToString() == "AutomaticRapid" ||
                    header.MeasurementMode.ToString() == "StepRapid")
                {
                    return true;
                }
            }

            // Otherwise the enum name must equal the query exactly, ignoring case. A partial name
            // such as "step" matches nothing.
            return header.MeasurementMode.ToString().ToLower() == Text.ToLower().Trim();
        }
    }
}
