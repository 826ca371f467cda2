using System.Collections.Generic;
using Meltazo.Calibration.Valrevia.Infrastructure.DataAccess;
using Meltazo.Calibration.Valrevia.Persistence.Search;

namespace Meltazo.Calibration.Valrevia.Persistence.Repositories
{
    /// <summary>
    /// Searches test headers by a single query with a set of fixed search filters.
    /// </summary>
    public class QuickSearchAssistant
    {
        /// <summary>
        /// This holds a set of fixed search filters applied to every query.
        /// </summary>
        private readonly List<SearchFilter> m_searchFilters;

        /// <summary>
        /// Initializes a new instance of the <see cref="QuickSearchAssistant"/> class.
        /// </summary>
        /// <param name="query">This holds the quick search query.</param>
        public QuickSearchAssistant(string query)
        {
            // Every filter receives the same query, and a header is kept when any one of them
            // matches. With a blank query each filter passes every header, so the whole base set
            // is returned.
            m_searchFilters = new List<SearchFilter>();

            // Include search by test title
            m_searchFilters.Add(new TitleFilter(query));

            // Include search by operator name.
            m_searchFilters.Add(new OperatorFilter(query));

            // Include search by machine name.
            m_searchFilters.Add(new MachineNameFilter(query));

            // Include search by machine serial.
            m_searchFilters.Add(new MachineSerialFilter(query));

            // Include search by axis under test.
            m_searchFilters.Add(new AxisUnderTestFilter(query));

            // Include search by approximate tag.
            m_searchFilters.Add(new ApproximateTagFilter(query));

            // Include search by system tag.
            m_searchFilters.Add(new SystemTagFilter(query));

            // Include search by test equipment type.
            m_searchFilters.Add(new TestEquipmentFilter(query));

            // Include search by notes.
            m_searchFilters.Add(new NotesFilter(query));

            // Include search by tag.
            m_searchFilters.Add(new Search.QuickSearch.TagFilter(query));

            // Include search by system tag.
            m_searchFilters.Add(new SystemTagFilter(query));
        }

        /// <summary>
        /// Quick search test headers. A header is included when any filter matches it.
        /// </summary>
        /// <param name="baseSet">This holds the base set of headers.</param>
        /// <returns>A search result.</returns>
        public IEnumerable<TestHeader> QuickSearch(IEnumerable<TestHeader> baseSet)
        {
            var results = new List<TestHeader>();

            foreach (var header in baseSet)
            {
                // Headers that are not SearchableTestHeader are silently left out of the results.
                var searchableHeader = header as SearchableTestHeader;

                if (searchableHeader == null)
                {
                    continue;
                }

                // For an empty filter list the header would be kept. Here the list is never empty.
                bool filtered = true;

                foreach (var filter in m_searchFilters)
                {
                    filtered = filter.Filter(searchableHeader);

                    // The filters are OR-ed. The first match keeps the header and the remaining
                    // filters are skipped. If none match, filtered ends false from the last
                    // filter.
                    if (filtered)
                    {
                        break;
                    }
                }

                if (filtered)
                {
                    results.Add(header);
                }
            }

            return results;
        }
    }
}
