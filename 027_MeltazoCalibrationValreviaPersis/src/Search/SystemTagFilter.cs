using Meltazo.Calibration.Valrevia.Infrastructure.DataAccess;

namespace Meltazo.Calibration.Valrevia.Persistence.Search
{
    /// <summary>
    /// the system tag filter.
    /// </summary>
    public class SystemTagFilter : TextFilterBase
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="SystemTagFilter"/> class. 
        /// </summary>
        /// <param name="tag">
        /// The tag. 
        /// </param>
        public SystemTagFilter(string tag)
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
            // A blank query passes every header.
            if (string.IsNullOrWhiteSpace(Text))
            {
                return true;
            }

            // Matches when any system tag contains the query text. Null entries are skipped.
            foreach (string tag in header.SystemTags)
            {
                if (tag == null)
                {
                    continue;
                }

                if (tag.Trim().ToLower().Contains(Text))
                {
                    return true;
                }
            }

            return false;
        }
    }
}
