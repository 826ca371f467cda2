namespace Meltazo.IO.Acquisition
{
	/// <summary>
	/// The direction of a crossing on which an edge trigger fires.
	/// </summary>
	public enum TriggerSlopeKind
	{
		Rising,
		Falling,
		Either
	}
}
