/*
 * Ethernet settings for the probe head. The constructor overwrites the base address and port with
 * fixed defaults. The class adds a line-feed flag and read and write timeouts, each starting at
 * 2000.
 */
namespace Vallerix.Cmm.Server.Interface.Properties.Configuration.Devices.ProbeHead.Connection.Ethernet
{
    public class Ethernet : Base.Ethernet.Ethernet
    {
        public Ethernet()
        {
            ip = "192.168.237.232";
            port = 1031;
        }

	private bool linefeed = false;
	public bool Linefeed
        {
            get { return linefeed; }
            set { linefeed = value; }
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
            // The Linefeed flag is not part of this text, unlike in the probe head's RS-232 class.
            return "Ethernet: " + base.ToString();
        }
    }
}
