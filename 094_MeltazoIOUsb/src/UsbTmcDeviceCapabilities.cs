using System;
using System.Diagnostics.CodeAnalysis;
using System.Security.Permissions;

namespace Meltazo.IO.Usb
{
	/// <summary>
	/// Bit flags for device-level capabilities taken from the GET_CAPABILITIES response.
	/// </summary>
	[FlagsAttribute()]
	public enum UsbTmcDeviceCapabilities
	{
		/// <summary>
		/// GET_CAPABILITIES response character 4 bit 0.
		/// </summary>
		SupportsTermChar = 0x01,
	}
}
