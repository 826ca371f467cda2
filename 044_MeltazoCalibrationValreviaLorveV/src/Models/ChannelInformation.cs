namespace Meltazo.Calibration.Valrevia.LorveVik.Models
{
    /// <summary>A measured channel and its unit.</summary>
    public class ChannelInformation : Identifiable
    {
        public string ChannelName { get; set; }

        public string Unit { get; set; }
    }
}
