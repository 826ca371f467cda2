/*
 * Declares the callback signature for receiving acquisition notifications.
 */
namespace Meltazo.IO.Acquisition
{
	public delegate void AcquisitionCallback(AcquisitionNotification state);
}
