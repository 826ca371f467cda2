namespace Meltazo.Calibration.Valrevia.Infrastructure.Entities
{
    using System.Collections.Generic;
    using System.Linq;

    using Meltazo.Calibration.Valrevia.Model.Library;

    /// <summary>
    /// Determines if a given channel name is linear, angular or straightness.
    /// </summary>
    public class ChannelLibrary
    {
        /// <summary>
        /// Determines if given channel is angular channel or not.
        /// </summary>
        /// <param name="channelName">Name of the channel.</param>
        /// <returns>Returns true if channel is angular;false otherwise.</returns>
        public static bool IsAngularChannel(string channelName)
        {
            if (string.IsNullOrEmpty(channelName))
            {
                return false;
            }

            if (channelName.Equals("ARA")
                || channelName.Equals("ARB")
                || channelName.Equals("ARC")
                || channelName.Equals("Angular"))
            {
                return true;
            }

            return false;
        }

        /// <summary>
        /// Determines if given channel is having trend or not.
        /// </summary>
        /// <param name="channelName">Channel name</param>
        /// <returns>Returns whether channel is having trend or not.</returns>
        public static bool IsChannelHavingTrend(string channelName)
        {
            if (string.IsNullOrEmpty(channelName))
            {
                return false;
            }

            return ChannelLibrary.IsStraightnessChannel(channelName);
        }

        /// <summary>
        /// Determines if given channel is CoeffOfExpansion of environment or not.
        /// </summary>
        /// <param name="channelName">Name of the channel.</param>
        /// <returns>Returns true if channel is CoeffOfExpansion;false otherwise.</returns>
        public static bool IsCoeffOfExpansionChannel(string channelName)
        {
            return !string.IsNullOrWhiteSpace(channelName) && channelName.Trim().Contains("CoeffOfExpansion");
        }

        /// <summary>
        /// Determines if given channel is environment or not.
        /// </summary>
        /// <param name="channel">Channel info Value</param>
        /// <returns>returns whether channel is environment or not.</returns>
        public static bool IsEnvironmentalChannel(ChannelInfo channel)
        {
            if (channel == null)
            {
                return false;
            }

            return channel.Kind.StartsWith("Env", System.StringComparison.OrdinalIgnoreCase);
        }

        /// <summary>
        /// Determines if given channel is EnvironmentFactor or not.
        /// </summary>
        /// <param name="channelName">Name of the channel.</param>
        /// <returns>Returns true if channel is EnvironmentFactor;false otherwise.</returns>
        public static bool IsEnvironmentFactorChannel(string channelName)
        {
            return !string.IsNullOrWhiteSpace(channelName) && channelName.Trim().Contains("EnvironmentFactor");
        }

        /// <summary>
        /// Determines if given channel is Flatness or not.
        /// </summary>
        /// <param name="channelName">Name of the channel.</param>
        /// <returns>Returns true if channel is Flatness;false otherwise.</returns>
        public static bool IsFlatnessChannel(string channelName)
        {
            if (string.IsNullOrEmpty(channelName))
            {
                return false;
            }

            return channelName.Equals("Flatness");
        }

        /// <summary>
        /// Determines if given channel is Humidity of environment or not.
        /// </summary>
        /// <param name="channelName">Name of the channel.</param>
        /// <returns>Returns true if channel is Humidity;false otherwise.</returns>
        public static bool IsHumidityChannel(string channelName)
        {
            return !string.IsNullOrWhiteSpace(channelName) && channelName.Trim().Contains("Humidity");
        }

        /// <summary>
        /// Determines if given channel is linear or not.
        /// </summary>
        /// <param name="channelName">Name of the channel.</param>
        /// <returns>Returns true if channel is linear;false otherwise.</returns>
        public static bool IsLinearChannel(string channelName)
        {
            if (string.IsNullOrEmpty(channelName))
            {
                return false;
            }

            if (channelName.Replace(channelName.First(), 'A').Equals("ATA"))
            {
                return true;
            }

            return false;
        }

        /// <summary>
        /// Determines if given channel is Pressure of environment or not.
        /// </summary>
        /// <param name="channelName">Name of the channel.</param>
        /// <returns>Returns true if channel is Pressure;false otherwise.</returns>
        public static bool IsPressureChannel(string channelName)
        {
            return !string.IsNullOrWhiteSpace(channelName) && channelName.Trim().Contains("Pressure");
        }

        /// <summary>
        /// Determines if given channel is straightness or not.
        /// </summary>
        /// <param name="channelName">Name of the channel.</param>
        /// <returns>Returns true if channel is straightness;false otherwise.</returns>
        public static bool IsStraightnessChannel(string channelName)
        {
            if (string.IsNullOrEmpty(channelName))
            {
                return false;
            }

            if (channelName.Equals("ATB")
                || channelName.Equals("ATC"))
            {
                return true;
            }

            return false;
        }

        /// <summary>
        /// Determines if given channel is Temperature of environment or not.
        /// </summary>
        /// <param name="channelName">Name of the channel.</param>
        /// <returns>Returns true if channel is Temperature;false otherwise.</returns>
        public static bool IsTemperatureChannel(string channelName)
        {
            return !string.IsNullOrWhiteSpace(channelName) && channelName.Trim().Contains("Temperature");
        }

        /// <summary>
        /// Decodes the given Display names and returns pair of channels names and relevant display names.
        /// </summary>
        /// <param name="displayNames">Display names</param>
        /// <returns>Collection that comprises of Channel names as keys and Corresponding Display names as values.</returns>
        public static IDictionary<string, string> DecodeChannelNames(IEnumerable<string> displayNames)
        {
            var tempChannelDisplayNames = new Dictionary<string, string>();
            var channelDisplayNames = new Dictionary<string, string>();

            // Decode the channel name and apply the suffix according to the naming convention of the individual channels.
            foreach (var displayName in displayNames)
            {
                var channelName = displayName.Trim();
                if (channelName.Length == 3)
                {
                    var tempChannelKey = channelName.Replace(channelName.First(), 'A');
                    tempChannelKey = tempChannelKey.Replace(channelName.Last(), 'B');

                    if (tempChannelDisplayNames.ContainsKey(tempChannelKey))
                    {
                        tempChannelKey = tempChannelKey.Replace(tempChannelKey.Last(), 'C');
                    }

                    tempChannelDisplayNames.Add(tempChannelKey, displayName);
                }
            }
            
            // Swap's channelname-key and display-name-value to display-name-key and channelname-value respectively.
            foreach (var tempChannelDisplayName in tempChannelDisplayNames)
            {
                channelDisplayNames.Add(tempChannelDisplayName.Value, tempChannelDisplayName.Key);
            }

            if (channelDisplayNames.Count() == 0)
            {
                channelDisplayNames.Add(displayNames.First(), displayNames.First());
            }

            return channelDisplayNames;
        }
    }
}
