namespace Meltazo.Calibration.Valrevia.Persistence.Repositories.Mongo_1_0.Models
{
    using System;
    using System.Collections.Generic;

    /// <summary>
    /// The class is used for storing information about a channel
    /// </summary>
    public class ChannelInformation : Identifiable
    {
        /// <summary>
        /// Gets or sets the name of the channel
        /// </summary>
        public string ChannelName { get; set; }

        /// <summary>
        /// Gets or sets the unit associated with the channel
        /// </summary>
        public string Unit { get; set; }

        public class Comparer : IEqualityComparer<ChannelInformation>
        {
            public bool Equals(ChannelInformation x, ChannelInformation y)
            {
                // Any of the three values being different makes instances unequal, including the
                // Id given by Identifiable. A null x or y throws here.
                return x.ChannelName == y.ChannelName &&
                       x.Unit == y.Unit &&
                       x.Id == y.Id;
            }

            public int GetHashCode(ChannelInformation obj)
            {
                // Guid.ToString never returns null, so the ?? fallback never applies. A null
                // ChannelName or Unit is hashed as an empty string, which matches null-equal-null
                // in Equals.
                return 17*(23 + (obj.Id.ToString() ?? Guid.Empty.ToString())).GetHashCode()*(23 + (obj.ChannelName ?? "").GetHashCode())*(23 + (obj.Unit ?? "")
                    .GetHashCode());
            }
        }
    }
}
