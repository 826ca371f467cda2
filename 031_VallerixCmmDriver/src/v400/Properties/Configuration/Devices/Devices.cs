/*
 * Groups the four device nodes: controller, line-scan controller, probe head and hand terminal.
 * Each is built once in the constructor from the same cmc and returned as that same instance on
 * every get, so settings read through any of them come from one device object.
 */
using Vallerix.Cmm.Driver.Devices;

namespace Vallerix.Cmm.Driver.v400.Properties.Configuration.Devices
{
    class Devices : Property
    {  
        private Controller.Controller _controller;

        private LineScanController.LineScanController _lineScanController;

        private ProbeHead.ProbeHead _probeHead;

        private HandTerminal.HandTerminal _handTerminal;

        public Devices(Vallerix.Cmm.Driver.Devices.Cmc cmc) : base(cmc) { 
            _controller = new Controller.Controller(cmc);
            _lineScanController = new LineScanController.LineScanController(cmc);
            _probeHead = new ProbeHead.ProbeHead(cmc);
            _handTerminal = new HandTerminal.HandTerminal(cmc);
        }

        public Controller.Controller Controller {
            get { return _controller; }
        }

        public LineScanController.LineScanController LineScanController {
            get { return _lineScanController; }
        }

        public ProbeHead.ProbeHead ProbeHead {
            get { return _probeHead; }
        }

        public HandTerminal.HandTerminal HandTerminal {
            get { return _handTerminal; }
        }
    }
}
