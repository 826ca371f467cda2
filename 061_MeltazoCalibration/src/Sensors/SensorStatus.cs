namespace Meltazo.Calibration.Sensors
{
	/// <summary>
	/// Represents the status of a sensor/detector
	/// </summary>
	public enum SensorStatus
	{
		/// <summary>
		/// Fine
		/// </summary>
		Ok = 0,

		/// <summary>
		/// Not available/nofitied
		/// </summary>
		NotAvailable,

		/// <summary>
		/// Not responding
		/// </summary>
		NotResponding,

		/// <summary>
		/// Not passed self test
		/// </summary>
		Failed,

		/// <summary>
		/// Not supported
		/// </summary>
		NotSupported
	}
}
