using Meltazo.Calibration.Valrevia.Infrastructure.DataAccess;

namespace Meltazo.Calibration.Valrevia.Persistence.Search
{
    /// <summary>
    /// The machine serial filter.
    /// </summary>
    public class MachineSerialFilter : TextFilterBase
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="MachineSerialFilter"/> class. 
        /// </summary>
        /// <param name="machineSerial">
        /// The machine serial. 
        /// </param>
        public MachineSerialFilter(string machineSerial)
            : base(machineSerial)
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
            // A blank serial query passes every header.
            if (string.IsNullOrWhiteSpace(Text))
            {
                return true;
            }

            // A substring match ignoring case, so "123" matches "A12345". A null serial never
            // matches.
            return header.MachineSerial != null && header.MachineSerial.Trim().ToLower().Contains(Text);
        }
    }
}
