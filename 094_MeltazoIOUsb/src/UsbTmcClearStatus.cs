/*
 * Clear status values: None (0) and BulkInFifoNotEmpty (1).
 */
namespace Meltazo.IO.Usb
{
	public enum UsbTmcClearStatus
	{
		None = 0x00,

		BulkInFifoNotEmpty = 0x01,
	}
}
