using Meltazo.Calibration.Valrevia.Infrastructure.DataAccess;

namespace Meltazo.Calibration.Valrevia.Persistence.Search
{
    /// <summary>
    /// The trigger mode filter.
    /// </summary>
    public class TriggerModeFilter : TextFilterBase
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="TriggerModeFilter"/> class. 
        /// </summary>
        /// <param name="triggerMode">
        /// The trigger mode. 
        /// </param>
        public TriggerModeFilter(string triggerMode)
            : base(triggerMode)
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
            // A blank trigger query passes every header.
            if (string.IsNullOrWhiteSpace(Text))
            {
                return true;
            }

            // The trigger enum name must equal the query exactly, ignoring case.
            return header.TriggerMode.ToString().ToLower() == Text.ToLower().Trim();
        }
    }
}
