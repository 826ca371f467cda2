/*
 * States an acquisition can be in, from started through triggered to completed, canceled or
 * errored.
 */
namespace Meltazo.IO.Acquisition
{
	public enum AcquisitionStatus
	{
		Triggered,
		Canceled,
		Completed,
		Started,
		PreTriggerAcquired,
		Errored
	}
}
