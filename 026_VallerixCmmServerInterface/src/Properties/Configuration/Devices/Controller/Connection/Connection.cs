/*
 * Keeps RS232, Ethernet and offline connection settings side by side. The integer Type chooses
 * which one ToString reports, and all three stay stored whatever Type is.
 */
using System;
using Vallerix.Cmm.Server.Interface.Properties.Configuration.Devices.Controller.Connection.Rs232;
using Vallerix.Cmm.Server.Interface.Properties.Configuration.Devices.Controller.Connection.Ethernet;
using Vallerix.Cmm.Server.Interface.Properties.Configuration.Devices.Controller.Connection.OffLine;

namespace Vallerix.Cmm.Server.Interface.Properties.Configuration.Devices.Controller.Connection
{	
	public class Connection : Property
	{
		/// <summary>
		/// Defaults to 1, so a new Connection reports its Ethernet settings.
		/// </summary>
		private int type = 1;
		private Rs232.Rs232 rs232 = new Rs232.Rs232();
		private Ethernet.Ethernet ethernet = new Ethernet.Ethernet();
		private OffLine.OffLine offline = new OffLine.OffLine();

		public Connection()
		{
		}
		
		public int Type {
			get { return type; }
			set { type = value; }
		}
						
		public Rs232.Rs232 Rs232 {
			get { return rs232; }
			set { rs232 = value; }
		}
		
		public Ethernet.Ethernet Ethernet {
			get { return ethernet; }
			set { ethernet = value; }
		}
		
		public OffLine.OffLine OffLine {
			get { return offline; }
			set { offline = value; }
		}
		
		/// <summary>
		/// Type 0 gives the RS232 text, 1 the Ethernet text and 3 the offline text; 2 and any other
		/// value give "Unknown". The chosen child must not be null, or the call throws a
		/// NullReferenceException.
		/// </summary>
		public override string ToString()
		{
			switch (type) {
        		
				case 0:
					return rs232.ToString();
					
				case 1:
					return ethernet.ToString();

				case 3:
					return offline.ToString();					

					default:
					return "Unknown";
			}			
		}        
	}
}
