/*
 * Exposes the probe head's connection node, built once from cmc. IsConfigured passes straight to
 * cmc.ProbeHead.IsConfigured on each get and set, with no value kept here.
 */
using Vallerix.Cmm.Driver.Devices;

namespace Vallerix.Cmm.Driver.v400.Properties.Configuration.Devices.ProbeHead
{
    class ProbeHead : Property
    {
        private Connection.Connection connection;

        public ProbeHead(Vallerix.Cmm.Driver.Devices.Cmc cmc) : base(cmc) {
            connection = new Connection.Connection(cmc);
        }

        public Connection.Connection Connection {
            get { return connection; }
        }

        public bool IsConfigured {
            get {
                return cmc.ProbeHead.IsConfigured;
            }

            set {
                cmc.ProbeHead.IsConfigured = value;
            }
        }
    }
}
