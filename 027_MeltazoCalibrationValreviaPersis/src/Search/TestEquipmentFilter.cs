using Meltazo.Calibration.Valrevia.Infrastructure.DataAccess;

namespace Meltazo.Calibration.Valrevia.Persistence.Search
{
    /// <summary>
    /// The equipment kind filter. 
    /// </summary>
    public class TestEquipmentFilter : TextFilterBase
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="TestEquipmentFilter"/> class. 
        /// </summary>
        /// <param name="anyEquipmentInfo">
        /// The any equipment info. 
        /// </param>
        public TestEquipmentFilter(string anyEquipmentInfo)
            : base(anyEquipmentInfo)
        {
        }

        /// <summary>
        /// The apply. 
        /// </summary>
        /// <param name="header">
        /// The header to filter on. 
        /// </param>
        /// <returns>
        /// True if the input object meets the requirements of the defined filter, false otherwise
        /// . 
        /// </returns>
        public override bool Filter(SearchableTestHeader header)
        {
            // A blank query passes every header.
            if (string.IsNullOrWhiteSpace(Text))
            {
                return true;
            }

            // A header with no equipment list cannot match a non-blank query.
            if (header.TestEquipment == null)
            {
                return false;
            }

            foreach (string equipment in header.TestEquipment)
            {
                // Blank equipment entries are skipped. Any entry containing the query text is
                // enough for a match.
                if (!string.IsNullOrWhiteSpace(equipment) && equipment.Trim().ToLower().Contains(Text))
                {
                    return true;
                }
            }

            return false;
        }
    }
}
