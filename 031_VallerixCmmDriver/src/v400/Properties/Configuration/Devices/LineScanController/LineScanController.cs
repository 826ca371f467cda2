/*
 * Holds the line-scan controller's connection node, built once from cmc, together with an
 * IsConfigured flag.
 */
using Vallerix.Cmm.Driver.Devices;

namespace Vallerix.Cmm.Driver.v400.Properties.Configuration.Devices.LineScanController
{
    class LineScanController : Property
    {
        private Connection.Connection connection;

        public LineScanController(Vallerix.Cmm.Driver.Devices.Cmc cmc) : base (cmc) {
            connection = new Connection.Connection(cmc);
        }

        public Connection.Connection Connection {
            get { return connection; }
        }

        /// <summary>
        /// This flag is kept only in this object. It starts false and is never read from or written
        /// to cmc, which differs from the hand terminal and probe head flags.
        /// </summary>
        private bool isConfigured;

        public bool IsConfigured
        {
            get
            {
                return isConfigured;
            }
            set
            {
                isConfigured = value;
            }
        }
    }
}
