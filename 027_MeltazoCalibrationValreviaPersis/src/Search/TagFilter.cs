using Meltazo.Calibration.Valrevia.Infrastructure.DataAccess;

namespace Meltazo.Calibration.Valrevia.Persistence.Search
{
    /// <summary>
    /// The tag filter.
    /// </summary>
    public class TagFilter : TextFilterBase
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="TagFilter"/> class. 
        /// </summary>
        /// <param name="tag">
        /// The tag. 
        /// </param>
        public TagFilter(string tag)
            : base(tag)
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
            // A blank tag query passes every header.
            if (string.IsNullOrWhiteSpace(Text))
            {
                return true;
            }

            foreach (string tag in header.Tags)
            {
                if (tag == null)
                {
                    continue;
                }

                // Unlike the quick-search and approximate tag filters, this requires the whole
                // trimmed tag to equal the query, ignoring case. "cal" does not match
                // "calibrated".
                if (tag.Trim().ToLower().Equals(Text))
                {
                    return true;
                }
            }

            return false;
        }
    }
}
