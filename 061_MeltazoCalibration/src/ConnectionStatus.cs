namespace Meltazo.Calibration
{
	/// <summary>
	/// Represents the status of a connection.
	/// </summary>
	public enum ConnectionStatus
	{
		/// <summary>
		/// No data is available.
		/// </summary>
		None = 0,

		/// <summary>
		/// The connection is detached.
		/// </summary>
		Detached,

		/// <summary>
		/// The connection is faulty.
		/// </summary>
		Faulty,

		/// <summary>
		/// The connection is fine.
		/// </summary>
		Ok,

		// States named by the device drivers and the capture program.
		Connected,
		NotConnected,
		Disconnected,
		Attached,
		Attempting,
		Opening,
		Waiting,
		Reconnection,
		Error,
		Good,
		Unstable,
		Unreachable,
		McuIdentified,
		DetectedButUnconfigured,
		FirmwareUpdating,
		NotAvailable,
		NotCalibrated,
		NotInitialised,
		Offline,
		Orphaned,
		Unknown,
		Undefined
	}
}
