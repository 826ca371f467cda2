namespace Meltazo.IO.Usb
{
	using System;

	/// <summary>
	/// Settings for a device.
	/// </summary>
	[Flags]
	public enum UsbIODeviceInfoSettings
	{
		/// <summary>None.</summary>
		None = 0,
		/// <summary>High speed device.</summary>
		HighSpeed = 0x00100000,
	}
}
