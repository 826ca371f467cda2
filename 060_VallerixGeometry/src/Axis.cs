namespace Vallerix.Geometry
{
	/// <summary>
	/// Enumeration of the principle axes.
	/// </summary>
	public enum Axis
	{
		/// <summary>
		/// Values are fixed at 0, 1 and 2, so casting to int gives a stable X, Y, Z order.
		/// </summary>
		X = 0,
		Y = 1,
		Z = 2
	}
	/// <summary>
	/// Enumeration of the parity (even or odd) of a permutation of three elements; i.e. the number of transpositions performed.
	/// </summary>
	public enum AxisPermutationParity
	{
		/// <summary>
		/// Values are explicit, so 0 and 1 stay stable when cast or stored.
		/// </summary>
		Even = 0,
		Odd = 1
	}
	/// <summary>
	/// Enumeration of the two types of repetition possibilities of a permutation containing three elements.
	/// </summary>
	public enum AxisRepetition
	{
		No = 0,
		Yes = 1
	}
}
