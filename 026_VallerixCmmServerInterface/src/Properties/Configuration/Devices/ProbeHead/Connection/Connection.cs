/*
 * Holds both RS-232 and Ethernet settings for the probe head, chosen by an integer Type. Both
 * objects are built up front and can be replaced, so switching transport is just a change of Type.
 */
namespace Vallerix.Cmm.Server.Interface.Properties.Configuration.Devices.ProbeHead.Connection
{
    public class Connection:Property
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
            // Type 0 gives the RS-232 text and 1 gives the Ethernet text. An unset Type is 0, and
            // any other value gives "Unknown".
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
