/*
 * Root of the configuration tree. It holds a Devices object that starts populated and can be
 * replaced as a whole through the setter.
 */
using Vallerix.Cmm.Server.Interface.Properties.Configuration.Devices;

namespace Vallerix.Cmm.Server.Interface.Properties.Configuration
{	
	public class Configuration : Property
	{
		private Devices.Devices devices = new Devices.Devices();

		public Configuration()
		{
		}

		public Devices.Devices Devices {
			get { return devices; }
			set { devices = value; }
		}
	}
}
