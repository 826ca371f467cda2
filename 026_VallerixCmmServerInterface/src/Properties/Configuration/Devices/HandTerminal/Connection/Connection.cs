/*
 * Holds both RS-232 and Ethernet settings for the hand terminal and picks the active one with an
 * integer Type. Both objects exist from construction, so changing Type needs no other setup.
 */
namespace Vallerix.Cmm.Server.Interface.Properties.Configuration.Devices.HandTerminal.Connection
{
    public class Connection : Property
    {
        private int type;
        public int Type
        {
            get { return type; }
            set { type = value; }
        }

        private Rs232.Rs232 rs232 = new Rs232.Rs232();
        public Rs232.Rs232 Rs232
        {
            get { return rs232; }
            set { rs232 = value; }
        }
        private Ethernet.Ethernet ethernet = new Ethernet.Ethernet();
        public Ethernet.Ethernet Ethernet
        {
            get { return ethernet; }
            set { ethernet = value; }
        }

        public override string ToString()
        {
            // An unset Type is 0, so the RS-232 text is the default; any value other than 0 or 1
            // gives "Unknown".
            switch (type)
            {
                case 0:
                    return rs232.ToString();
                case 1:
                    return ethernet.ToString();
                default:
                    return "Unknown";
            }
        }
    }
}
