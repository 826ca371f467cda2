using System;

namespace Meltazo.Calibration.RotaryIndexer
{
	/// <summary>
	/// Rotary indexer errors.
	/// </summary>
	[Flags]
	public enum RotaryIndexerStatus
	{
		/// <summary>
		/// No error
		/// </summary>
		None = 0,

		/// <summary>
		/// Rotary unreferenced (sensor is off the reference mark)
		/// </summary>
		Unreferenced = 1 << 0,

		/// <summary>
		/// Low resolution
		/// </summary>
		LowResolution = 1 << 1,

		/// <summary>
		/// Buffer overrun
		/// </summary>
		BufferOverrun = 1 << 2,

		/// <summary>
		/// Sensor failure
		/// </summary>
		SensorFailure = 1 << 3,

		/// <summary>
		/// Low battery
		/// </summary>
		LowBattery = 1 << 4,

		/// <summary>
		/// Unstable readings
		/// </summary>
		Unstable = 1 << 5,

		/// <summary>
		/// Servo error
		/// </summary>
		ServoError = 1 << 6,

		/// <summary>
		/// Sensor error
		/// </summary>
		SensorError = 1 << 7,

		/// <summary>
		/// Device is powered down
		/// </summary>
		PoweredDown = 1 << 8,

		/// <summary>
		/// Cannot communicate with device
		/// </summary>
		NotAvailable = 1 << 9
	}
}
