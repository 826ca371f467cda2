using Meltazo.Calibration.Valrevia.Infrastructure.DataAccess;

namespace Meltazo.Calibration.Valrevia.Persistence.Search
{
    /// <summary>
    /// The operator name filter.
    /// </summary>
    public class OperatorFilter : TextFilterBase
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="OperatorFilter"/> class.
        /// </summary>
        /// <param name="operatorName">
        /// The operator name.
        /// </param>
        public OperatorFilter(string operatorName)
            : base(operatorName)
        {
        }

        /// <summary>
        /// Applies the filter.
        /// </summary>
        /// <param name="header">
        /// The header to filter on.
        /// </param>
        /// <returns>
        /// True if the header contains the operator name, false otherwise.
        /// </returns>
        public override bool Filter(SearchableTestHeader header)
        {
            // A blank operator query passes every header.
            if (string.IsNullOrWhiteSpace(Text))
            {
                return true;
            }

            // A case-insensitive substring match, so "smi" matches "Smith". A header with no
            // operator fails a non-blank query.
            return header.Operator != null && header.Operator.Trim().ToLower().Contains(Text);
        }
    }
}
