/*
 * Forwards path and address to EndpointReader and adds nothing else.
 */
using Meltazo.IO;

namespace Meltazo.IO.Usb
{
	public class UsbTmcStreamer : EndpointReader
	{
		public UsbTmcStreamer(string path, int address) : base(path, address)
		{
		}
	}
}
