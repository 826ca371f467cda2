/*
 * Acquisition events that are reported through the callback delegate.
 */
namespace Meltazo.IO.Acquisition
{
	public enum AcquisitionNotification
	{
		Triggered,
		Progress,
		Canceled,
		Completed,
		Started,
		PreTriggerCaptured,
		Error
	}
}
