using Meltazo.Calibration.Valrevia.Infrastructure.DataAccess;

namespace Meltazo.Calibration.Valrevia.Persistence.Search
{
    /// <summary>
    /// the axis under test filter.
    /// </summary>
    public class AxisUnderTestFilter : TextFilterBase
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="AxisUnderTestFilter"/> class.
        /// </summary>
        /// <param name="axisName">
        /// The axis name.
        /// </param>
        public AxisUnderTestFilter(string axisName)
            : base(axisName)
        {
        }

        /// <summary>
        /// Applies the filter.
        /// </summary>
        /// <param name="header">
        /// The header to filter on. 
        /// </param>
        /// <returns>
        /// True if the axis under test matches that provided, false otherwise. 
        /// </returns>
        public override bool Filter(SearchableTestHeader header)
        {
            // A blank axis query passes every header.
            if (string.IsNullOrWhiteSpace(Text))
            {
                return true;
            }

            // A substring match, ignoring case and surrounding spaces. A header with no axis never
            // matches a non-blank query.
            return header.AxisUnderTest != null && header.AxisUnderTest.Trim().ToLower().Contains(Text);
        }
    }
}
