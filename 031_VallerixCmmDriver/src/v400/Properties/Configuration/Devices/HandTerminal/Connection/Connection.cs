/*
 * Groups the hand terminal's connection settings: a connection type number plus RS-232 and
 * Ethernet sub-objects. All three are built once over the same Cmc, and the getters return those
 * same instances on every access. Changing Type goes through cmc.HandTerminal.CommunicationSetting
 * as a read, modify and write-back sequence.
 */
using Vallerix.Cmm.Server.Interface.Properties.Configuration.Devices.HandTerminal;

namespace Vallerix.Cmm.Driver.v400.Properties.Configuration.Devices.HandTerminal.Connection
{
    internal class Connection: Property
    {
        private Rs232.Rs232 _rs232;
        private Ethernet.Ethernet _ethernet;

        public Connection(Vallerix.Cmm.Driver.Devices.Cmc cmc) : base(cmc)
        {
            _rs232 = new Rs232.Rs232(cmc);
            _ethernet = new Ethernet.Ethernet(cmc);
        }

        public int Type
        {
            get
            {
                return cmc.HandTerminal.CommunicationSetting.Connection.Type;
            }
            set
            {
                // The changed type is committed by assigning the whole setting back through the
                // CommunicationSetting setter, not just left on the fetched object.
                Vallerix.Cmm.Server.Interface.Properties.Configuration.Devices.HandTerminal.HandTerminal ht = cmc.HandTerminal.CommunicationSetting;
                ht.Connection.Type = value;
                cmc.HandTerminal.CommunicationSetting = ht;
            }
        }

        public Rs232.Rs232 Rs232
        {
            get
            {
                return _rs232;
            }
        }

        public Ethernet.Ethernet Ethernet
        {
            get
            {
                return _ethernet;
            }
        }
    }
}
