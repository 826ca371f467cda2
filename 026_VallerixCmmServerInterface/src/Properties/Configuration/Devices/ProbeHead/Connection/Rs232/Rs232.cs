/*
 * Serial settings for the probe head: COM2 at 19200 baud, 8 data bits, one stop bit, no parity,
 * XOn/XOff handshake, and DTR and RTS on. It also adds a line-feed flag.
 */
namespace Vallerix.Cmm.Server.Interface.Properties.Configuration.Devices.ProbeHead.Connection.Rs232
{
    public class Rs232 : Base.Rs232.Rs232
    {
        public Rs232()
        {
            port = "COM2";
            baudrate = 19200;
            parity = (int)Base.Rs232.Parity.None;
            databits = 8;
            stopbits = 1;
            handshake = (int)Base.Rs232.Handshake.XOnXOff;
            dtrenable = true;
            rtsenable = true;
            readtimeout = 2000;
            writetimeout = 2000;
            readbuffersize = 2048;
            writebuffersize = 1024;
        }

        private bool linefeed = false;
	public bool Linefeed
        {
            get { return linefeed; }
            set { linefeed = value; }
        }
        public override string ToString()
        {
            // With Linefeed false the text starts "RS232: LF OFF, " and then the base description
            // follows.
            return "RS232: LF " + (linefeed ? "ON" : "OFF") + ", " + base.ToString();
        }
    }
}
