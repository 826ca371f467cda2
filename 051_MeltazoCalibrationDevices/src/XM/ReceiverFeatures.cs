namespace Meltazo.Calibration.Devices.XM
{
	/// <summary>
	/// Receiver Features.
	/// </summary>
	public class ReceiverFeatures
	{
		/// <summary>
		/// IPreGain Source.
		/// </summary>
		public ReceiverFeaturesSetting IPreGainSource { get; set; }

		/// <summary>
		/// Edge Source.
		/// </summary>
		public ReceiverFeaturesSetting EdgeSource { get; set; }
	}
}
