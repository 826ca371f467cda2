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
		NotSupported,

		// Other names for a good reading, as the device drivers and the capture program spell it.
		OK = Ok,
		Good = Ok,
		SensorOk = Ok,
		Nominal = Ok,
		None = Ok,
		Override = Ok, // the unit's port code for a usable reading (0)

		// Port and reading states named by the device drivers and the capture program.
		Unknown = NotSupported + 1,
		Setup,
		InitialisingSensor,
		Uninitialized,
		OutOfRange,
		Underrange,
		NotCalibrated,
		FactorySetDefault,
		Faulty,
		Offline,
		NotConnected,
		NotFitted,
		CommunicationLost,
		Invalid,
		ReadingInvalid,
		PortReadFail,
		SensorHardwareError,
		OriginalSensorNotConnected
	}
}
