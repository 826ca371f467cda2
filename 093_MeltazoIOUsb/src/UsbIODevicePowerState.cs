namespace Meltazo.IO.Usb
{
	/// <summary>
	/// Device power states used to notify drivers of attached devices of their current power state.
	/// </summary>
	public enum UsbIODevicePowerState
	{
		/// <summary>Powered down and not responding to bus requests.</summary>
		D3 = 3,
		/// <summary>Powered, but in reset, with nothing operational.</summary>
		D2 = 2,
		/// <summary>Low power state.</summary>
		D1 = 1,
		/// <summary>Fully active and communicating.</summary>
		D0 = 0,
	}
}
