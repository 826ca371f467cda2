namespace Meltazo.Calibration.Laser
{
	/// <summary>
	/// Kind of laser averaging
	/// </summary>
	public enum AveragingKind
	{
		/// <summary>
		/// No Averaging
		/// </summary>
		None = 0,

		/// <summary>
		/// Fast Averaging
		/// </summary>
		Fast = 1,

		/// <summary>
		/// Slow Averaging
		/// </summary>
		Slow = 2
	}
}
