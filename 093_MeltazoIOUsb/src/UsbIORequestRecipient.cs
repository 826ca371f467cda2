namespace Meltazo.IO.Usb
{
	/// <summary>
	/// Destinations for USB control requests.
	/// </summary>
	/// <seealso cref="U.SynchronousControl"/>
	/// <seealso cref="U.Control"/>
	/// <remarks><p>Reference: <b>USB2.0 Specification</b>, Section 9.3.1</p></remarks>
	public enum UsbIORequestRecipient
	{
		/// <summary>Device.</summary>
		Device = 0,
		/// <summary>Device interface.</summary>
		Interface = 1,
		/// <summary>Endpoint.</summary>
		Endpoint = 2,
		/// <summary>Other.</summary>
		Other = 3,
	}
}
