/*
 * Wraps the controller's connection node, which is built once in the constructor from the shared
 * cmc and returned as the same instance by every Connection get.
 */
using Vallerix.Cmm.Driver.Devices;

namespace Vallerix.Cmm.Driver.v400.Properties.Configuration.Devices.Controller
{
    class Controller : Property
    {
        private Connection.Connection connection;

        public Controller(Vallerix.Cmm.Driver.Devices.Cmc cmc) : base(cmc) {
            connection = new Connection.Connection(cmc); 
        }

        public Connection.Connection Connection {
            get { return connection; }
        }
    }
}
