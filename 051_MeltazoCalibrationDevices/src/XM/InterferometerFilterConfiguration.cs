namespace Meltazo.Calibration.Devices.XM
{
	/// <summary>
	/// Interferometer filter configuration.
	/// </summary>
	public class InterferometerFilterConfiguration
	{
		/// <summary>
		/// DecimationFactor.
		/// </summary>
		public DecimationFactor DecimationFactor { get; set; }

		/// <summary>
		/// ExponentialFilter.
		/// </summary>
		public ExponentialFilterTap ExponentialFilterTap { get; set; }
	}
}
