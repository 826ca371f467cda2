namespace Meltazo.Calibration.Devices.XM
{
	/// <summary>
	/// Define diode servo parameters.
	/// </summary>
	public class DiodeServoParameters
	{
		/// <summary>
		/// Diode Level
		/// </summary>
		public int Level { get; set; }

		/// <summary>
		/// Diode Step
		/// </summary>
		public int Step { get; set; }

		/// <summary>
		/// Diode Selection
		/// </summary>
		public DiodeSelection DiodeSelection { get; set; }

		/// <summary>
		/// Modulation Selection
		/// </summary>
		public ModulationSelection ModulationSelection { get; set; }

		/// <summary>
		/// Disable blanking pulse.
		/// </summary>
		public bool BlankingPulseDisabled { get; set; }

		/// <summary>
		/// Swap Diode.
		/// </summary>
		public bool SwapDiode { get; set; }

		/// <summary>
		/// Enable Roll Simulator.
		/// </summary>
		public bool EnableRollSimulator { get; set; }

		/// <summary>
		/// Disable Tracker.
		/// </summary>
		public bool DisableTracker { get; set; }
	}
}
