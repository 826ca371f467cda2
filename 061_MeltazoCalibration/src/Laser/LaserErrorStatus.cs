using System;

namespace Meltazo.Calibration.Laser
{
	/// <summary>
	/// Laser head errors.
	/// </summary>
	[Flags]
	public enum LaserErrorStatus
	{
		/// <summary>
		/// No error
		/// </summary>
		None = 0,

		/// <summary>
		/// Laser head is preheating - not in error as such
		/// wait until this clears and use readings as normal
		/// </summary>
		Preheat = 1,

		/// <summary>
		/// Data lost - measurement data lost - clear when measurement taken OK
		/// </summary>
		DataLoss = 2,

		/// <summary>
		/// Beam low -  but still showing fringes
		/// </summary>
		BeamLow = 4,

		/// <summary>
		/// Beam loss detected - indicates a position measurement problem
		/// </summary>
		BeamLoss = 8,

		/// <summary>
		/// Overspeed warning - indicates that the speed has exceeded the specifications
		/// </summary>
		Overspeed = 16,

		/// <summary>
		/// Laser saturated.
		/// </summary>
		Saturation = 32,

		/// <summary>
		/// The measurements are unstable
		/// </summary>
		Unstable = 64,

		/// <summary>
		/// Buffer overflow
		/// </summary>
		Overflow = 128,

		/// <summary>
		/// Could not connect to laser
		/// </summary>
		NotAvailable = 256,

		/// <summary>
		/// Communications error
		/// </summary>
		CommunicationsError = 512,

		/// <summary>
		/// Operation in progress after LaserError reset called.
		/// </summary>
		ResetPending = 1024,

		/// <summary>
		/// Warning flags
		/// </summary>
		Warning = BeamLow | Saturation,
		
		/// <summary>
		/// Error flags
		/// </summary>
		Error = DataLoss | BeamLoss | Overspeed | Overflow | CommunicationsError,

		/// <summary>
		/// Not ready flags
		/// </summary>
		NotReady = Preheat | DataLoss | BeamLoss | Overspeed | Unstable | Overflow | NotAvailable | CommunicationsError | ResetPending,

		// Other names for the flags above, as the device drivers and the capture program spell them.
		NoError = None,
		LaserReady = None,
		Initializing = Preheat,
		PreheatStabilisation = Preheat,
		HeadNotStable = Unstable,
		VeryLowSignal = Unstable,
		Reset = ResetPending,
		CommsError = CommunicationsError,
		BeamBlocked = BeamLoss,
		MaxSpeedExceeded = Overspeed,
		BufferOverflow = Overflow,
		LaserBeamWarning = BeamLow,
		LaserInCavitation = Saturation,
		ServoError = NotAvailable,
		Unavailable = NotAvailable,

		// Signal and head errors that the capture program tests.
		SignalOverload = 2048,
		RateError = 4096,
		SignalTooLow = 8192,
		PacketFrequencyNonOne = 16384,
		PowerFailureError = 32768,
		CalculationRequired = 65536
	}
}
