/*
 * Holds a channel's name and unit, stored in the table named ChannelInformation.
 */
namespace Meltazo.Calibration.Jalvifen.Models
{
    public class ChannelInformation : Identifiable
    {
        public ChannelInformation() { }

        public string ChannelName { get; set; }

        public string Unit { get; set; }

    }
}
