namespace Meltazo.IO.Usb
{
	using System;

	/// <summary>
	/// Information about a driver.
	/// </summary>
	[Flags]
	public enum UsbIODriverInfoTypes
	{
		/// <summary>None.</summary>
		None = 0,
		/// <summary>Checked build.</summary>
		CheckedBuild = 0x00000010,
		/// <summary>Demo version.</summary>
		DemoVersion = 0x00000020,
		/// <summary>Light version.</summary>
		LightVersion = 0x00000100,
	}
}
