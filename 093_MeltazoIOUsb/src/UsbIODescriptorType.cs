namespace Meltazo.IO.Usb
{
	/// <summary>
	/// Descriptor types.
	/// </summary>
	/// <remarks><p>Reference: <b>USB2.0 Specification</b>, Sections 9.1 and 9.4</p></remarks>
	/// <seealso cref="U.GetDescriptor"/>
	public enum UsbIODescriptorType
	{
		/// <summary>Uninitialized.</summary>
		None = 0,
		/// <summary>Device descriptor.</summary>
		Device = 1,
		/// <summary>Configuration descriptor.</summary>
		Configuration = 2,
		/// <summary>String descriptor.</summary>
		String = 3,
		/// <summary>Interface descriptor.</summary>
		Interface = 4,
		/// <summary>Endpoint descriptor.</summary>
		Endpoint = 5,
		/// <summary>HID descriptor.</summary>
		Hid = 33,
	}
}
