/*
 * Holds the line-scan controller's connection type in cmc.LineScanController.CommunicationSetting,
 * plus an Ethernet child built once from the same cmc. This device has no serial child.
 */
using System;
using Vallerix.Cmm.Driver.Devices;

namespace Vallerix.Cmm.Driver.v400.Properties.Configuration.Devices.LineScanController.Connection
{
    class Connection : Property
    {
        private Ethernet.Ethernet _ethernet;

        public Connection(Vallerix.Cmm.Driver.Devices.Cmc cmc) : base(cmc) {
            _ethernet = new Ethernet.Ethernet(cmc);
        }

        public int Type {

            get { 
                
                return cmc.LineScanController.CommunicationSetting.Connection.Type; 
            }

            // Copies out the whole setting, changes only Connection.Type and assigns the setting
            // back so that cmc receives the change.
            set {
                global::Vallerix.Cmm.Server.Interface.Properties.Configuration.Devices.LineScanController.LineScanController comSettings = cmc.LineScanController.CommunicationSetting;
                comSettings.Connection.Type = value;
                cmc.LineScanController.CommunicationSetting = comSettings;
            }
        }

        public Ethernet.Ethernet Ethernet {
            get { return _ethernet; }
        }
    }
}
