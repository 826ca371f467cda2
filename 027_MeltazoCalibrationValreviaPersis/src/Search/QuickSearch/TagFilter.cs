using Meltazo.Calibration.Valrevia.Infrastructure.DataAccess;

namespace Meltazo.Calibration.Valrevia.Persistence.Search.QuickSearch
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
            // A blank query passes every header.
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


                // A substring match against each non-null tag, so a partial tag still finds the
                // header.
                if (tag.Trim().ToLower().Contains(Text))
                {
                    return true;
                }
            }

            return false;
        }
    }
}
