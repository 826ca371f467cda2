namespace Meltazo.IO.Usb
{
	/// <summary>
	/// Delegate defining a method with which to create appropriate managed objects <see cref="UsbIODevice"/> or one its derived classes.
	/// </summary>
	/// <param name="devicePath">The device path of the device from which to attempt to create a <see cref="UsbIODevice"/>.</param>
	public delegate UsbIODevice UsbIODeviceCreator( string devicePath );
}
