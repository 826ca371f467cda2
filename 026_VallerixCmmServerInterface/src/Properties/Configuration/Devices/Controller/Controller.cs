/*
 * Wraps a single Connection, which can be replaced through the setter, and reports it through
 * ToString. A default Controller therefore gives "Ethernet: " followed by the IP and port.
 */
using Vallerix.Cmm.Server.Interface.Properties.Configuration.Devices.Controller.Connection;

namespace Vallerix.Cmm.Server.Interface.Properties.Configuration.Devices.Controller
{	
	public class Controller : Property
	{
		private Connection.Connection connection = new Connection.Connection();
		
		public Controller()
		{
		}
		
		public Connection.Connection Connection {
			get { return connection; }
			set { connection = value; }
		}
		
		public override string ToString()
		{
			return connection.ToString();
		}
	}
}
