using System;
using System.Diagnostics.CodeAnalysis;
using System.Security.Permissions;

namespace Meltazo.IO.Usb
{
	/// <summary>
	/// Bit flags for interface capabilities; values can be combined bitwise.
	/// </summary>
	[FlagsAttribute()]
	public enum UsbTmcInterfaceCapabilities
	{
		/// <summary>
		/// GET_CAPABILITIES response character 4 bit 0.
		/// </summary>
		ListenOnly = 0x1,
		
		/// <summary>
		/// GET_CAPABILITIES response character 4 bit 1.
		/// </summary>
		TalkOnly = 0x02,

		/// <summary>
		/// GET_CAPABILITIES response character 4 bit 2.
		/// </summary>
		SupportsIndicatorPulse = 0x04,

		/// <summary>
		/// This bit is not named in the GET_CAPABILITIES comments above it.
		/// </summary>
		CanStream = 0x08,
	}
}
