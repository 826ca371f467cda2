/*
 * Stores the TCP port setting as a read/write integer that starts at 1294; the setter keeps any
 * int, with no range check.
 */
namespace Vallerix.Cmm.Server.Interface.Properties.Server.TCPServer.TCP
{
    using Vallerix.Cmm;
    using System.Xml.Serialization;

    public class TCP : Vallerix.Cmm.Server.Interface.Property
    {
        private int port = 1294;
        /// <summary>
        /// Port property
        /// </summary>
        public int Port
        {
            get
            {
                return port;
            }
            set
            {
                port = value;
            }
        }
    }
}
