/*
 * Probe head settings: a Connection from the ProbeHead namespace, replaceable through the setter,
 * and an IsConfigured flag that starts false. ToString reports only the connection's own text.
 */
using Vallerix.Cmm.Server.Interface.Properties.Configuration.Devices.ProbeHead.Connection;

namespace Vallerix.Cmm.Server.Interface.Properties.Configuration.Devices.ProbeHead
{	
	public class ProbeHead : Property
	{
		private Connection.Connection connection = new Connection.Connection();
		private bool isconfigured;
		
		public ProbeHead()
		{
		}
		
		public Connection.Connection Connection {
			get { return connection; }
			set { connection = value; }
		}
		
		public bool IsConfigured {
			get { return isconfigured; }
			set { isconfigured = value; }
		}
		
		public override string ToString()
		{
			return connection.ToString();
		}
	}
}
