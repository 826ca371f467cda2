using Vallerix.Cmm.Server.Interface.Properties.Configuration.Devices.LineScanController;

namespace Vallerix.Cmm.Driver.v400.Properties.Configuration.Devices.LineScanController
{
    /// <summary>
    /// Line scan controller settings. The configured flag is kept only in this object and is never
    /// passed to the controller.
    /// </summary>
    internal class LineScanController: Property
    {
        private Connection.Connection connection;

        /// <summary>
        /// False until a caller sets it.
        /// </summary>
        private bool isConfigured;

        public LineScanController(Vallerix.Cmm.Driver.Devices.Cmc cmc):base(cmc)
        {
            connection = new Connection.Connection(cmc);
        }

        public Connection.Connection Connection
        {
            get
            {
                return connection;
            }
        }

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
