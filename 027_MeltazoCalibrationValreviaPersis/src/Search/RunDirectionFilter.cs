using Meltazo.Calibration.Valrevia.Infrastructure.DataAccess;

namespace Meltazo.Calibration.Valrevia.Persistence.Search
{
    /// <summary>
    /// The run direction filter.
    /// </summary>
    public class RunDirectionFilter : SearchFilter
    {
        /// <summary>
        /// The direction. 
        /// </summary>
        private readonly bool? m_direction;

        /// <summary>
        /// Initializes a new instance of the <see cref="RunDirectionFilter"/> class. 
        /// </summary>
        /// <param name="direction">
        /// The direction. 
        /// </param>
        public RunDirectionFilter(bool? direction)
        {
            m_direction = direction;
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
            // A null direction means the query does not care, so every header passes.
            if (!m_direction.HasValue)
            {
                return true;
            }

            // Only headers whose bidirectional flag equals the requested value pass.
            if (header.IsBidirectional != m_direction.Value)
            {
                return false;
            }

            return m_direction.HasValue;
        }
    }
}
