using Meltazo.Calibration.Valrevia.Infrastructure.DataAccess;

namespace Meltazo.Calibration.Valrevia.Persistence.Search
{
    /// <summary>
    /// The title filter.
    /// </summary>
    public class TitleFilter : TextFilterBase
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="TitleFilter"/> class. 
        /// </summary>
        /// <param name="title">
        /// The title. 
        /// </param>
        public TitleFilter(string title)
            : base(title)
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
            // A blank title query passes every header.
            if (string.IsNullOrWhiteSpace(Text))
            {
                return true;
            }

            // A substring match on the trimmed, lower-cased name. A null name fails any non-blank
            // query.
            return header.Name != null && header.Name.Trim().ToLower().Contains(Text);
        }
    }
}
