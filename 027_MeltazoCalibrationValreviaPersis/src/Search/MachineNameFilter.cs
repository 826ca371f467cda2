using Meltazo.Calibration.Valrevia.Infrastructure.DataAccess;

namespace Meltazo.Calibration.Valrevia.Persistence.Search
{
    /// <summary>
    /// The machine name filter.
    /// </summary>
    public class MachineNameFilter : TextFilterBase
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="MachineNameFilter"/> class. 
        /// </summary>
        /// <param name="machineName">
        /// The machine name. 
        /// </param>
        public MachineNameFilter(string machineName)
            : base(machineName)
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
            // A blank machine name query passes every header.
            if (string.IsNullOrWhiteSpace(Text))
            {
                return true;
            }

            // A case-insensitive substring match on the trimmed name. Headers without a name fail
            // any non-blank query.
            return header.MachineName != null && header.MachineName.Trim().ToLower().Contains(Text);
        }
    }
}
