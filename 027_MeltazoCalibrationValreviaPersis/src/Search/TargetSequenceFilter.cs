using Meltazo.Calibration.Valrevia.Infrastructure.DataAccess;

namespace Meltazo.Calibration.Valrevia.Persistence.Search
{
    /// <summary>
    /// The target sequence filter.
    /// </summary>
    public class TargetSequenceFilter : TextFilterBase
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="TargetSequenceFilter"/> class. 
        /// </summary>
        /// <param name="targetSequence">
        /// The target sequence. 
        /// </param>
        public TargetSequenceFilter(string targetSequence)
            : base(targetSequence)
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
            // A blank sequence query passes every header.
            if (string.IsNullOrWhiteSpace(Text))
            {
                return true;
            }

            // The query must equal the enum name in full, ignoring case and spaces. Substrings do
            // not match.
            return header.TargetSequenceKind.ToString().ToLower() == Text.ToLower().Trim();
        }
    }
}
