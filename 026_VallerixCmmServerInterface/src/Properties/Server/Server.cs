/*
 * Groups the server's settings into two child Property objects, one for TCP settings and one for
 * the form. Each is created by a field initializer, so a fresh Server returns a ready object from
 * either getter. The setters replace the whole child object and store whatever they are given,
 * null included.
 */
namespace Vallerix.Cmm.Server.Interface.Properties.Server
{
    using Vallerix.Cmm;
    using System.Xml.Serialization;
    using Vallerix.Cmm.Server.Interface.Properties.Server.TCPServer;
    using Vallerix.Cmm.Server.Interface.Properties.Server.Form;

    public class Server : Vallerix.Cmm.Server.Interface.Property
    {
        //TCP Server
        private Vallerix.Cmm.Server.Interface.Properties.Server.TCPServer.TCPServer tcpserver = new Vallerix.Cmm.Server.Interface.Properties.Server.TCPServer.TCPServer();
        /// <summary>
        /// Reading TCPServer.TCP.Port on a new Server gives the default from TCP, 1294, because
        /// every level is built by a field initializer.
        /// </summary>
        public Vallerix.Cmm.Server.Interface.Properties.Server.TCPServer.TCPServer TCPServer
        {
            get
            {
                return tcpserver;
            }
            set
            {
                tcpserver = value;
            }
        }

        //Form
        private Vallerix.Cmm.Server.Interface.Properties.Server.Form.Form form = new Vallerix.Cmm.Server.Interface.Properties.Server.Form.Form();
        public Vallerix.Cmm.Server.Interface.Properties.Server.Form.Form Form
        {
            get
            {
                return form;
            }
            set
            {
                form = value;
            }
        }
    }
}
