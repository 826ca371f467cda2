namespace Meltazo.IO.Usb
{
	/// <summary>
	/// Types of USB control requests.
	/// </summary>
	/// <seealso cref="U.SynchronousControl"/>
	/// <seealso cref="U.Control"/>
	/// <remarks><p>Reference: <b>USB2.0 Specification</b>, Section 9.3</p></remarks>
	public enum UsbIORequestType
	{
		/// <summary>Standard request type.</summary>
		Standard = 0x0,
		/// <summary>Class specific request type.</summary>
		Class = 0x1,
		/// <summary>Vendor specific request type.</summary>
		Vendor = 0x2,
	}
}
