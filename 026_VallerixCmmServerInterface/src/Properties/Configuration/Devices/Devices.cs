/*
 * Groups the device settings: a controller, a line-scan controller, a probe head and a hand
 * terminal. The first three belong to each Devices instance, while the hand terminal is a static
 * field shared by all instances.
 */
using Vallerix.Cmm.Server.Interface.Properties.Configuration.Devices.Controller;
using Vallerix.Cmm.Server.Interface.Properties.Configuration.Devices.LineScanController;
using Vallerix.Cmm.Server.Interface.Properties.Configuration.Devices.ProbeHead;
using Vallerix.Cmm.Server.Interface.Properties.Configuration.Devices.HandTerminal;

namespace Vallerix.Cmm.Server.Interface.Properties.Configuration.Devices
{	
	public class Devices : Property
	{
		private Controller.Controller controller = new Controller.Controller();
	  private LineScanController.LineScanController lineScanController = new LineScanController.LineScanController();
		private ProbeHead.ProbeHead probeHead = new ProbeHead.ProbeHead();
		/// <summary>
		/// Because this field is static, one object is created for the type and shared by every
		/// Devices instance.
		/// </summary>
		private static HandTerminal.HandTerminal handTerminal = new HandTerminal.HandTerminal();
					
		public Devices()
		{
		}
		
		public Controller.Controller Controller {
			get { return controller; }
			set { controller = value; }
		}

    public LineScanController.LineScanController LineScanController
    {
      get { return lineScanController; }
      set { lineScanController = value; }
    }
		
		public ProbeHead.ProbeHead ProbeHead {
			get { return probeHead; }
			set { probeHead = value; }
		}

		/// <summary>
		/// Assigning through any Devices instance replaces the hand terminal that all of them see.
		/// </summary>
		public HandTerminal.HandTerminal HandTerminal {
			get { return handTerminal; }
			set { handTerminal = value; }
		}
	}
}
