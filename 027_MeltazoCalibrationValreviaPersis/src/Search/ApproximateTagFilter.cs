using Meltazo.Calibration.Valrevia.Infrastructure.DataAccess;

namespace Meltazo.Calibration.Valrevia.Persistence.Search
{
    /// <summary>
    /// The approximate tag filter.
    /// </summary>
    public class ApproximateTagFilter : TextFilterBase
    {
        /// <summary>
        ///  Initializes a new instance of the <see cref="ApproximateTagFilter"/> class. 
        /// </summary>
        /// <param name="tag">
        ///  The tag.
        /// </param>
        public ApproximateTagFilter(string tag)
            : base(tag)
        {
        }

        /// <summary>
        ///  Applies the filter. 
        /// </summary>
        /// <param name="header">
        ///  The header to filter on. 
        /// </param>
        /// <returns>
        ///  True if the header contained the tag (in any combination), false otherwise. 
        /// </returns>
        public override bool Filter(SearchableTestHeader header)
        {
            // An empty or whitespace query leaves Text null, so this filter passes every header
            // rather than excluding them all.
            if (string.IsNullOrWhiteSpace(Text))
            {
                return true;
            }

            foreach (string tag in header.Tags)
            {
                // Null entries in the tag list are skipped rather than dereferenced.
                if (tag == null)
                {
                    continue;
                }

                // Text is already trimmed and lower-cased by the base class, so only the tag is
                // normalised here. This is a substring match: "cal" matches "Calibrated".
                if (tag.Trim().ToLower().Contains(Text))
                {
                    return true;
                }
            }

            return false;
        }
    }
}
