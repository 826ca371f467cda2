/*
 * Controller serial settings. The constructor runs after the base initializers and replaces
 * several defaults, most visibly 115200 baud instead of 9600, handshake 2, and DTR and RTS both
 * on.
 */
using Vallerix.Cmm.Server.Interface.Properties.Base.Rs232;

namespace Vallerix.Cmm.Server.Interface.Properties.Configuration.Devices.Controller.Connection.Rs232
{
	public class Rs232 : Vallerix.Cmm.Server.Interface.Properties.Base.Rs232.Rs232
	{		
		/// <summary>
		/// Protocol starts at 2, SerialPortMode at 0 and AutoSearch at true; none of them affects
		/// ToString.
		/// </summary>
		private int protocol = 2;
		private int serialportmode;
		private bool autosearch = true;
		
		public Rs232():base()
		{
			port = "COM1";
			baudrate = 115200;
			parity = 0;
			databits = 8;
			stopbits = 1;
			handshake = 2;
			dtrenable = true;
			rtsenable = true;
			readtimeout = 2000;
			writetimeout = 2000;
			readbuffersize = 2048;
			writebuffersize = 1024;
		}

		public int Protocol {
			get { return protocol; }
			set { protocol = value; }
		}
		
		public int SerialPortMode {
			get { return serialportmode; }
			set { serialportmode = value; }
		}
		
		public bool AutoSearch {
			get { return autosearch; }
			set { autosearch = value; }
		}
		
		/// <summary>
		/// With the defaults this gives "RS232: COM1, 115200".
		/// </summary>
		public override string ToString()
		{
			return "RS232: " + base.ToString();
		}
	}
}
