using Meltazo.Calibration.Valrevia.Infrastructure.DataAccess;
using System;

namespace Meltazo.Calibration.Valrevia.Persistence.Search
{
    /// <summary>
    /// A filter for the date of the test.
    /// </summary>
    public class DateFilter : SearchFilter
    {
        /// <summary>
        /// The start of the range. 
        /// </summary>
        private readonly DateTime? m_start;

        /// <summary>
        /// The end of the range. 
        /// </summary>
        private readonly DateTime? m_end;

        /// <summary>
        /// Initializes a new instance of the <see cref="DateFilter"/> class. 
        /// </summary>
        /// <param name="start">
        /// The start. 
        /// </param>
        /// <param name="end">
        /// The end. 
        /// </param>
        public DateFilter(DateTime? start, DateTime? end)
        {
            m_start = start;
            m_end = end;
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
            // Each bound is optional and inclusive. A missing bound leaves that side open, so with
            // neither bound every header passes.
            bool startResult = false;
            bool endResult = false;

            if (m_start.HasValue)
            {
                startResult = header.Date >= m_start.Value;
            }
            else
            {
                startResult = true;
            }

            if (m_end.HasValue)
            {
                // The comparison includes the time of day. An end value at midnight excludes tests
                // later that same day.
                endResult = header.Date <= m_end.Value;
            }
            else
            {
                endResult = true;
            }

            // If the start is later than the end, no header can satisfy both bounds.
            return startResult && endResult;
        }
    }
}
