/*
 * Reads and writes the hand terminal's Ethernet address and port inside
 * cmc.HandTerminal.CommunicationSetting, with every access locked on cmc.HandTerminal. Each setter
 * fetches the setting, sets Connection.Type to 1, changes its one field, then assigns the whole
 * setting back.
 */
using Vallerix.Cmm.Server.Interface.Properties.Base.Ethernet;

namespace Vallerix.Cmm.Driver.v400.Properties.Configuration.Devices.HandTerminal.Connection.Ethernet
{
    internal class Ethernet: Property
    {
        public Ethernet(Vallerix.Cmm.Driver.Devices.Cmc cmc) : base(cmc)
        {

        }

        public string IP
        {
            get
            {
                string theValue = "";
                lock (cmc.HandTerminal)
                {
                    theValue = cmc.HandTerminal.CommunicationSetting.Connection.Ethernet.IP;
                }
                return theValue;
            }
            set
            {
                // The lock covers the whole fetch, modify and assign sequence, so an IP write and
                // a Port write running at once cannot each assign back a setting that lacks the
                // other's change.
                lock (cmc.HandTerminal)
                {
                    Vallerix.Cmm.Server.Interface.Properties.Configuration.Devices.HandTerminal.HandTerminal ht = cmc.HandTerminal.CommunicationSetting;
                    // Writing any Ethernet field also writes type 1, while the RS-232 setters
                    // write 0, so whichever field was written last decides the connection type.
                    ht.Connection.Type = 1;
                    ht.Connection.Ethernet.IP = value;
                    cmc.HandTerminal.CommunicationSetting = ht;
                }
            }
        }

        public int Port
        {
            get
            {
                int theValue = 0;
                lock (cmc.HandTerminal)
                {
                    theValue = cmc.HandTerminal.CommunicationSetting.Connection.Ethernet.Port;
                }
                return theValue;
            }
            set
            {
                lock (cmc.HandTerminal)
                {
                    Vallerix.Cmm.Server.Interface.Properties.Configuration.Devices.HandTerminal.HandTerminal ht = cmc.HandTerminal.CommunicationSetting;
                    ht.Connection.Type = 1;
                    ht.Connection.Ethernet.Port = value;
                    cmc.HandTerminal.CommunicationSetting = ht;
                }
            }
        }
    }
}
