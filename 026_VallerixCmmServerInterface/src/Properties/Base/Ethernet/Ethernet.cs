/*
 * Abstract base that holds an IP string and a port number with plain get/set access. The fields
 * are protected so subclasses can reset their defaults, and ToString joins them as "ip:port".
 */
namespace Vallerix.Cmm.Server.Interface.Properties.Base.Ethernet
{	
	public abstract class Ethernet : Property
	{
		protected string ip = "192.168.237.232";
		protected int port = 1027;
						
		protected Ethernet()
		{
		}

		public string IP {
			get { return ip; }
			set { ip = value; }
		}
		
		public int Port {
			get { return port; }
			set { port = value; }
		}
		
		public override string ToString()
		{
			return ip + ":" + port.ToString();
		}
	}
}
