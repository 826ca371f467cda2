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
		Ok
	}
}
