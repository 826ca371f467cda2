/*
 * The signal or mechanism a trigger watches, which selects the TriggerFactory builder.
 */
namespace Meltazo.IO.Acquisition
{
	public enum TriggerSource
	{
		OnRequest,

		TPin,

		SignalStrength,

		Value,

		AbsoluteValue,

		Deviation,

		AbsoluteDeviation
	}
}
