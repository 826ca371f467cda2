namespace Meltazo.IO.Usb
{
	using System;

	/// <summary>
	/// Options for a device.
	/// </summary>
	[Flags]
	public enum UsbIODeviceOptions
	{
		/// <summary>Reset device on close.</summary>
		/// <remarks><p>Some USB devices require a full reset to be refreshed (eg.Microchip PIC18f4550)</p></remarks>
		ResetDeviceOnClose = 0x00000001,
		/// <summary>Unconfigure device on close.</summary>
		UnconfigureOnClose = 0x00000002,
		/// <summary>Allow device to be woken in low power state by remote peripheral.</summary>
		EnableRemoteWakeup = 0x00000004,
	}
}
