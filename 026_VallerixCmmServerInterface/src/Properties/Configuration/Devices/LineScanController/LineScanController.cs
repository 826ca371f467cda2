/*
 * Line scan controller property that pairs an Ethernet-only connection with an IsConfigured flag
 * that starts false. ToString passes through to the connection, which reports only the Ethernet
 * settings.
 */
namespace Vallerix.Cmm.Server.Interface.Properties.Configuration.Devices.LineScanController
{
    public class LineScanController:Property
    {
        private Connection.Connection connection = new Connection.Connection();
        public Connection.Connection Connection
        {
            get { return connection; }
            set { connection = value; }
        }
        private bool isconfigured = false;
        public bool IsConfigured
        {
            get { return isconfigured; }
            set { isconfigured = value; }
        }
        public override string ToString()
        {
            return connection.ToString();
        }
    }
}
