/*
 * Connection settings for the line scan controller, holding only an Ethernet sub-object that is
 * created once from the Cmc and returned as the same instance on every access.
 */
using Vallerix.Cmm.Server.Interface.Properties.Configuration.Devices.LineScanController.Connection;

namespace Vallerix.Cmm.Driver.v400.Properties.Configuration.Devices.LineScanController.Connection
{
    internal class Connection: Property
    {
        private Ethernet.Ethernet _ethernet;

        public Connection(Vallerix.Cmm.Driver.Devices.Cmc cmc):base(cmc)
        {
            _ethernet = new Ethernet.Ethernet(cmc);
        }

        public Ethernet.Ethernet Ethernet
        {
            get
            {
                return _ethernet;
            }
        }
    }
}
