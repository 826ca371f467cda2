namespace Vallerix.Geometry
{
	/// <summary>
	/// Enumeration of rotation types - either rotating standard or right-hand rule type.
	/// </summary>
	public enum RotationType
    {
		/// <summary>
		/// Values are explicit, so 0 and 1 stay stable when cast or stored.
		/// </summary>
		S = 0,
		R = 1
	}
}
