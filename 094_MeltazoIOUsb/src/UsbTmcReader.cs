/*
 * Passes the path and address unchanged to EndpointReader and adds no behavior of its own.
 */
using Meltazo.IO;

namespace Meltazo.IO.Usb
{
	public class UsbTmcReader : EndpointReader
	{
		public UsbTmcReader(string path, int address) : base(path, address)
		{
		}
	}
}
