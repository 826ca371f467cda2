namespace Meltazo.IO.Acquisition
{
	/// <summary>
	/// The side of a level on which a level trigger fires. Above and Below are the names that
	/// AbsLevelTrigger uses for the same two kinds.
	/// </summary>
	public enum TriggerLevelKind
	{
		HigherThan,
		LowerThan,
		Above = HigherThan,
		Below = LowerThan
	}
}
