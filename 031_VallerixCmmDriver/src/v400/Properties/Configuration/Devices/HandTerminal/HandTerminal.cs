/*
 * Exposes the hand terminal's connection node and passes IsConfigured straight through to
 * cmc.HandTerminal.IsConfigured, with no lock and no value kept in this object.
 */
using Vallerix.Cmm.Driver.Devices;

namespace Vallerix.Cmm.Driver.v400.Properties.Configuration.Devices.HandTerminal
{
    class HandTerminal : Property
    {
        private Connection.Connection connection;

        public HandTerminal(Vallerix.Cmm.Driver.Devices.Cmc cmc) : base(cmc) {
            connection = new Connection.Connection(cmc);
        }

        public Connection.Connection Connection {
            get { return connection; }
        }

        /// <summary>
        /// Every get and set goes to cmc, so the value always reflects the device object's current
        /// state.
        /// </summary>
        public bool IsConfigured {
            get {
                return cmc.HandTerminal.IsConfigured;
            }

            set {
                cmc.HandTerminal.IsConfigured = value;
            }
        }
    }
}
