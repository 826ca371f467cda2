namespace Meltazo.Calibration
{
	/// <summary>
	/// Represents a direction of travel
	/// </summary>
	public enum DirectionSense
	{
		/// <summary>
		/// Positive direction, typically away from the reference mark
		/// </summary>
		Positive = 0,

		/// <summary>
		/// Negative direction, typically toward the reference mark
		/// </summary>
		Negative
	}
}
