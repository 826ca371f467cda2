/*
 * Holds the controller's connection settings. Type reads and writes the connection type number
 * inside cmc.Controller.Communication.CommunicationSetting, while the Rs232 and Ethernet children,
 * built once from the same cmc, handle the per-transport fields.
 */
using System;
using Vallerix.Cmm.Driver.Devices;

namespace Vallerix.Cmm.Driver.v400.Properties.Configuration.Devices.Controller.Connection
{
    class Connection : Property
    {
        private Rs232.Rs232 _rs232;

        private Ethernet.Ethernet _ethernet;

        private ConnectionTypes _type = ConnectionTypes.Ethernet;

        public Connection(Vallerix.Cmm.Driver.Devices.Cmc cmc) : base(cmc) {
            _rs232 = new Rs232.Rs232(cmc);
            _ethernet = new Ethernet.Ethernet(cmc);
        }

        public int Type {
            get {
                return (int)cmc.Controller.Communication.CommunicationSetting.Connection.Type;
            }

            // Fetches the whole communication setting, changes only its connection type and
            // assigns the setting back, so the change reaches cmc through the CommunicationSetting
            // setter.
            set { 
                global::Vallerix.Cmm.Server.Interface.Properties.Configuration.Devices.Controller.Controller comSetting = cmc.Controller.Communication.CommunicationSetting;
                comSetting.Connection.Type = value;
                cmc.Controller.Communication.CommunicationSetting = comSetting;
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
