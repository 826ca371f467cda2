/*
 * Serial settings for the hand terminal. The constructor replaces the base values with COM3 at
 * 4800 baud, 8 data bits, one stop bit, no parity and no handshake, with DTR and RTS on.
 */
namespace Vallerix.Cmm.Server.Interface.Properties.Configuration.Devices.HandTerminal.Connection.Rs232
{
    public class Rs232 : Base.Rs232.Rs232
    {
        public Rs232()
        {
            port = "COM3";
            baudrate = 4800;
            parity = (int)Base.Rs232.Parity.None;
            databits = 8;
            stopbits = 1;
            handshake = (int)Base.Rs232.Handshake.None;
            dtrenable = true;
            rtsenable = true;
            readtimeout = 2000;
            writetimeout = 2000;
            readbuffersize = 2048;
            writebuffersize = 1024;
        }

        public override string ToString()
        {
            // The label marks the transport, and the base supplies the settings.
            return "RS232: " + base.ToString();
        }
    }
}
