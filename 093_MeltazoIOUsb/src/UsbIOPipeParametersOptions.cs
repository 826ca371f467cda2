namespace Meltazo.IO.Usb
{
	using System;

	/// <summary>
	/// Options for pipe read/write configuration.
	/// </summary>
	[Flags]
	public enum UsbIOPipeParametersOptions
	{
		/// <summary>Short transfers are okay on IN (read) pipes.</summary>
		/// <remarks><p>Reference: <b>USBD.h</b>, Flag <b>USBD_SHORT_TRANSFER_OK</b></p></remarks>
		ShortTransferOk = 0x00010000,
	}
}
