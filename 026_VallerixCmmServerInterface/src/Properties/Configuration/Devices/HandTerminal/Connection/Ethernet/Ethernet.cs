/*
 * Ethernet settings for the hand terminal. The constructor overwrites the base address and port
 * with fixed defaults. The class adds a carriage-return flag and read and write timeouts, each
 * starting at 2000.
 */
namespace Vallerix.Cmm.Server.Interface.Properties.Configuration.Devices.HandTerminal.Connection.Ethernet
{
    public class Ethernet : Base.Ethernet.Ethernet
    {
        public Ethernet()
        {
            ip = "192.168.237.232";
            port = 1032;
        }

        private bool carriagereturn = false;
	public bool CarriageReturn
        {
            get { return carriagereturn; }
            set { carriagereturn = value; }
        }

        private int readtimeout = 2000;
        public int ReadTimeout
        {
            get { return readtimeout; }
            set { readtimeout = value; }
        }
        private int writetimeout = 2000;
        public int WriteTimeout
        {
            get { return writetimeout; }
            set { writetimeout = value; }
        }

        public override string ToString()
        {
            // Only a label is added; the address text comes from the base class.
            return "Ethernet: " + base.ToString();
        }
    }
}
