/*
 * Status codes: 0x00 to 0x02 are None, Success and Pending; 0x80 and above are failure or transfer
 * states.
 */
namespace Meltazo.IO.Usb
{
	
	public enum UsbTmcStatus
	{
		SplitInProgress = 0x83,
		SplitNotInProgress = 0x82,
		TransferNotInProgress = 0x81,
		Failed = 0x80,
		Pending = 0x02,
		Success = 0x01,
		None = 0x00
	}
}
