using Meltazo.Calibration.Valrevia.Infrastructure.DataAccess;

namespace Meltazo.Calibration.Valrevia.Persistence.Search
{
    /// <summary>
    /// The base class for search filters. 
    /// </summary>
    public abstract class SearchFilter
    {
        /// <summary>
        /// Method to determine if the input object fits the defined filter criteria. 
        /// </summary>
        /// <param name="header">
        /// The header to filter on. 
        /// </param>
        /// <returns>
        /// True if the input object meets the requirements of the defined filter, false otherwise. 
        /// </returns>
        public abstract bool Filter(SearchableTestHeader header);
    }
}
