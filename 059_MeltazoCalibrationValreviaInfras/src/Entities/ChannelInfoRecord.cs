namespace Meltazo.Calibration.Valrevia.Infrastructure.Entities
{
    using System;

    /// <summary>
    /// This class comprises of Channel Info details.
    /// </summary>
    public class ChannelInfoRecord
    {
        /// <summary>
        /// Gets or sets the guid.
        /// </summary>
        public Guid Id { get; set; }

        /// <summary>
        /// Gets or sets the name.
        /// </summary>       
        public string Name { get; set; }

        /// <summary>
        /// Gets or sets a value indicating whether the channel contains a trend.
        /// </summary>   
        public bool ContainsTrend { get; set; }
    }
}
