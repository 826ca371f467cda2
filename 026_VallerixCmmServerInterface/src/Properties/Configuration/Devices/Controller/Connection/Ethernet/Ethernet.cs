/*
 * Controller Ethernet settings. The constructor sets the same IP and port the base class already
 * starts with, and the class adds two timeouts, 5000 and 500 by default, whose units are not
 * stated here.
 */
using Vallerix.Cmm.Server.Interface.Properties.Base.Ethernet;

namespace Vallerix.Cmm.Server.Interface.Properties.Configuration.Devices.Controller.Connection.Ethernet
{
	public class Ethernet : Vallerix.Cmm.Server.Interface.Properties.Base.Ethernet.Ethernet
	{
		private int htimeout = 5000;
		private int ptimeout = 500;
				
		public Ethernet()
		{
			ip = "192.168.237.232";
			port = 1027;
		}
			
		public int HTimeout {
			get { return htimeout; }
			set { htimeout = value; }
		}
		
		public int PTimeout {
			get { return ptimeout; }
			set { ptimeout = value; }
		}
		
		/// <summary>
		/// Prefixes the base "ip:port" text with "Ethernet: ".
		/// </summary>
		public override string ToString()
		{
			return "Ethernet: " + base.ToString();
		}
	}
}
