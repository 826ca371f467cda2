namespace Meltazo.Calibration.Devices.XM
{
	/// <summary>
	/// Provides access to the XM60 error bits.
	/// </summary>
	public class XM60ErrorInfo
	{
		/// <summary>
		/// Gets or sets the interferometer errors.
		/// </summary>
		public int InterferometerErrors { get; set; }

		/// <summary>
		/// Gets or sets the safety status.
		/// </summary>
		public int SafetyStatus { get; set; }

		/// <summary>
		/// Gets or sets the comparator bits.
		/// </summary>
		public int ComparatorBits { get; set; }
	}
}
