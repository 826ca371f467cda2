using Meltazo.Calibration.Valrevia.Infrastructure.DataAccess;

namespace Meltazo.Calibration.Valrevia.Persistence.Search
{
    /// <summary>
    /// A base implementation defining text filter behaviour. 
    /// </summary>
    public abstract class TextFilterBase : SearchFilter
    {
        /// <summary>
        /// Filter implementation. 
        /// </summary>
        /// <param name="header">
        /// The header to filter on. 
        /// </param>
        /// <returns></returns>
        public abstract override bool Filter(SearchableTestHeader header);

        /// <summary>
        /// Initializes a new instance of the <see cref="TextFilterBase"/> class. 
        /// </summary>
        /// <param name="text">
        /// The text. 
        /// </param>
        protected TextFilterBase(string text)
        {
            // Null or whitespace input leaves Text null. Subclasses test for that and then pass
            // every header.
            if (!string.IsNullOrWhiteSpace(text))
            {
                // The text is normalised once here, so subclasses can compare it directly against
                // trimmed, lower-cased field values.
                Text = text.Trim().ToLower();
            }
        }

        /// <summary>
        /// Gets or sets the text. 
        /// </summary>
        protected string Text { get; set; }
    }
}
