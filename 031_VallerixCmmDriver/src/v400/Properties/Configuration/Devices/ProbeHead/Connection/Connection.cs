/*
 * Holds the probe head's connection type in cmc.ProbeHead.CommunicationSetting, plus Rs232 and
 * Ethernet children, each built once in the constructor from the same cmc.
 */
using System;
using Vallerix.Cmm.Driver.Devices;

namespace Vallerix.Cmm.Driver.v400.Properties.Configuration.Devices.ProbeHead.Connection
{
    class Connection : Property
    {
        private Rs232.Rs232 _rs232;

        private Ethernet.Ethernet _ethernet;

        public Connection(Vallerix.Cmm.Driver.Devices.Cmc cmc) : base(cmc) {
            _rs232 = new Rs232.Rs232(cmc);
            _ethernet = new Ethernet.Ethernet(cmc);
        }

        public int Type {
            get {

                return cmc.ProbeHead.CommunicationSetting.Connection.Type;
            }

            // Fetches the setting, changes only its connection type and assigns it back, so the
            // other fields return to cmc as they were read.
            set
            {
                global::Vallerix.Cmm.Server.Interface.Properties.Configuration.Devices.ProbeHead.ProbeHead comSettings = cmc.ProbeHead.CommunicationSetting;
                comSettings.Connection.Type = value;
                cmc.ProbeHead.CommunicationSetting = comSettings;
            }
        }

        public Rs232.Rs232 Rs232 {
            get { return _rs232; }
        }

        public Ethernet.Ethernet Ethernet {
            get { return _ethernet; }
        }
    }
}
