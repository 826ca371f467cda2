using System;
using System.Diagnostics.CodeAnalysis;
using System.Security.Permissions;

namespace Meltazo.IO.Usb
{
	/// <summary>
	/// Flags read from the first data byte of an abort bulk-in status response.
	/// </summary>
	[FlagsAttribute()]
	public enum UsbTmcAbortBulkInStatus
	{
		/// <summary>
		/// With no flag set, the device's bulk-IN buffer holds no remaining data.
		/// </summary>
		None = 0x00,

		/// <summary>
		/// Bit 4 of the first byte of data received from the device is as follows:
		/// Bit 4 – if bit 0=0, then this will be 0. If bit 0=1, then this shall indicate if there is data remaining in the device’s bulk-IN buffer
		/// <remarks>TMC 1.00 Table 36 *note 3</remarks>
		/// </summary>
		BulkInFifoNotEmpty = 0x01,
	}
}
