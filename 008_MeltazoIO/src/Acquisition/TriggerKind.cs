/*
 * The condition a trigger tests: a level comparison or an edge direction.
 */
namespace Meltazo.IO.Acquisition
{
	public enum TriggerKind
	{
		None,

		LevelHigherThan,

		LevelLowerThan,

		EdgeRising,

		EdgeFalling,

		EdgeRisingAndFalling
	}
}
