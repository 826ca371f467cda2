using Meltazo.Calibration.Valrevia.Infrastructure.DataAccess;

namespace Meltazo.Calibration.Valrevia.Persistence.Search
{
    /// <summary>
    /// The notes filter.
    /// </summary>
    public class NotesFilter : TextFilterBase
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="NotesFilter"/> class. 
        /// </summary>
        /// <param name="notes">
        /// The notes. 
        /// </param>
        public NotesFilter(string notes)
            : base(notes)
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
            // A blank notes query passes every header.
            if (string.IsNullOrWhiteSpace(Text))
            {
                return true;
            }

            // A substring match on trimmed, lower-cased notes. Text is already normalised, so
            // normalising it again changes nothing.
            return header.Notes != null && header.Notes.Trim().ToLower().Contains(Text.ToLower().Trim());
        }
    }
}
