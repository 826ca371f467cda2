/*
 * Forwards path and address to EndpointWriter and adds no behavior of its own.
 */
namespace Meltazo.IO.Usb
{
	public class UsbTmcWriter : EndpointWriter
	{
		public UsbTmcWriter(string path, int address) : base(path, address)
		{
		}
	}
}
