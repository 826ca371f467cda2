/*
 * Abstract base that holds serial-port settings as plain fields, with get/set properties that
 * check no ranges. Subclasses such as the controller's Rs232 assign their own defaults in their
 * constructors, which run after these field initializers.
 */
namespace Vallerix.Cmm.Server.Interface.Properties.Base.Rs232
{	
	public abstract class Rs232 : Property
	{
		protected string port = "COM1";
		protected int baudrate = 9600;
		/// <summary>
		/// Parity and handshake are kept as raw ints and start at 0; nothing here maps them to a
		/// serial-port enumeration.
		/// </summary>
		protected int parity;
		protected int databits = 8;
		protected int stopbits = 1;
		protected int handshake;
		protected int readtimeout = 2000;
		protected int writetimeout = 2000;
		protected int readbuffersize = 2048;
		protected int writebuffersize = 1024;
		protected bool dtrenable = false;
		/// <summary>
		/// Unlike dtrenable, rtsenable has no initializer, so it starts false by default.
		/// </summary>
		protected bool rtsenable;
						
		protected Rs232()
		{
		}

		public string Port {
			get { return port; }
			set { port = value; }
		}
		
		public int Baudrate {
			get { return baudrate; }
			set { baudrate = value; }
		}		

		public int Parity {
			get { return parity; }
			set { parity = value; }
		}
				
		public int Databits {
			get { return databits; }
			set { databits = value; }
		}
				
		public int StopBits {
			get { return stopbits; }
			set { stopbits = value; }
		}		

		public int Handshake {
			get { return handshake; }
			set { handshake = value; }
		}
		
		public bool DtrEnable {
			get { return dtrenable; }
			set { dtrenable = value; }
		}
		
		public bool RtsEnable {
			get { return rtsenable; }
			set { rtsenable = value; }
		}
					
		public int ReadTimeout {
			get { return readtimeout; }
			set { readtimeout = value; }
		}
		
		public int WriteTimeout {
			get { return writetimeout; }
			set { writetimeout = value; }
		}
		
		public int ReadBufferSize {
			get { return readbuffersize; }
			set { readbuffersize = value; }
		}
		
		public int WriteBufferSize {
			get { return writebuffersize; }
			set { writebuffersize = value; }
		}
		
		/// <summary>
		/// Reports only the port name and the baud rate, for example "COM1, 9600" with the defaults
		/// above.
		/// </summary>
		public override string ToString()
		{
			return port + ", " + baudrate.ToString();
		}
	}
}
