using System.Collections.Generic;
using Meltazo.Calibration.Valrevia.Infrastructure.DataAccess;
using Meltazo.Calibration.Valrevia.Persistence.Search;

namespace Meltazo.Calibration.Valrevia.Persistence.Repositories
{
    /// <summary>
    /// The search assistant for headers.
    /// </summary>
    public class SearchAssistantForHeaders
    {
        /// <summary>
        /// The search filters to apply to search.
        /// </summary>
        private readonly List<SearchFilter> m_searchFilters;

        /// <summary>
        /// Initializes a new instance of the <see cref="SearchAssistantForHeaders"/> class. 
        /// </summary>
        /// <param name="query">
        /// The query. 
        /// </param>
        public SearchAssistantForHeaders(SearchQuery query)
        {
            // Every criterion adds a filter. Criteria the user left blank or null become filters
            // that pass every header, so only the supplied fields restrict results.
            m_searchFilters = new List<SearchFilter>();

            // # DATE ################
            m_searchFilters.Add(
                new DateFilter(query.StartDateRange, query.EndDateRange));

            // # TITLE ###############
            m_searchFilters.Add(new TitleFilter(query.Title));

            // # NOTES ###############
            m_searchFilters.Add(new NotesFilter(query.Notes));

            // # OPERATOR ############
            m_searchFilters.Add(new OperatorFilter(query.Operator));

            // # MACHINE NAME ########
            m_searchFilters.Add(new MachineNameFilter(query.MachineName));

            // # MACHINE SERIAL ######
            m_searchFilters.Add(new MachineSerialFilter(query.MachineSerial));

            // # TEST EQUIPMENT #######
            m_searchFilters.Add(
                new TestEquipmentFilter(query.EquipmentKind));

            // # AXIS #################
            m_searchFilters.Add(new AxisUnderTestFilter(query.AxisUnderTest));

            // # RUN DIRECTION ########
            m_searchFilters.Add(new RunDirectionFilter(query.IsBidirectional));

            // # TARGET SEQUENCE #######
            m_searchFilters.Add(new TargetSequenceFilter(query.TargetSequence));

            // # TRIGGER #############
            m_searchFilters.Add(new TriggerModeFilter(query.TriggerMode));

            // # MEASUREMENT MODE ####
            m_searchFilters.Add(
                new MeasurementModeFilter(query.MeasurementMode.ToString()));

            // # TAG #################
            m_searchFilters.Add(new TagFilter(query.Tag));

            // # SYSTEM TAG ##########
            m_searchFilters.Add(new SystemTagFilter(query.SystemTag));
        }

        /// <summary>
        /// The search.
        /// </summary>
        /// <param name="baseSet">The base set of test headers to search on.</param>
        /// <returns>
        /// The search results.
        /// </returns>
        public IEnumerable<TestHeader> Search(IEnumerable<TestHeader> baseSet)
        {
            // The results keep the order of the base set.
            var results = new List<TestHeader>();

            foreach (var header in baseSet)
            {
                // Headers that are not SearchableTestHeader are dropped rather than matched.
                var searchableHeader = header as SearchableTestHeader;

                if (searchableHeader == null)
                {
                    continue;
                }

                // The filters are AND-ed, so a header survives only if every filter passes. With
                // all criteria blank, every searchable header is returned.
                bool filtered = true;

                foreach (var filter in m_searchFilters)
                {
                    filtered = filter.Filter(searchableHeader);

                    // The first failing filter rejects the header and the remaining filters are
                    // skipped. The order affects only speed, not the result.
                    if (!filtered)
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
