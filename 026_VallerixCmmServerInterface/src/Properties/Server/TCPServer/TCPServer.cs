/*
 * Wraps the TCP settings object in a TCPServer Property and creates it in a field initializer, so
 * the TCP getter of a new instance returns an object already holding the default port. The setter
 * swaps in the whole object without a check.
 */
namespace Vallerix.Cmm.Server.Interface.Properties.Server.TCPServer
{
    using Vallerix.Cmm;
    using System.Xml.Serialization;
    using Vallerix.Cmm.Server.Interface.Properties.Server.TCPServer.TCP;

    public class TCPServer : Vallerix.Cmm.Server.Interface.Property
    {
        //TCP settings
        private Vallerix.Cmm.Server.Interface.Properties.Server.TCPServer.TCP.TCP tcp = new Vallerix.Cmm.Server.Interface.Properties.Server.TCPServer.TCP.TCP();
        public Vallerix.Cmm.Server.Interface.Properties.Server.TCPServer.TCP.TCP TCP
        {
            get
            {
                return tcp;
            }
            set
            {
                tcp = value;
            }
        }
    }
}
