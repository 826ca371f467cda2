/*
 * Connection settings for the line scan controller, which has only an Ethernet link; its text is
 * that Ethernet object's text.
 */
namespace Vallerix.Cmm.Server.Interface.Properties.Configuration.Devices.LineScanController.Connection
{
    public class Connection:Property
    {
        private Ethernet.Ethernet ethernet = new Ethernet.Ethernet();
        public Ethernet.Ethernet Ethernet
        {
            get { return ethernet; }
            set { ethernet = value; }
        }

        public override string ToString()
        {
            return ethernet.ToString();
        }
    }
}
