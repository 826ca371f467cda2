/*
 * Reads and writes the line-scan controller's Ethernet IP and port in
 * cmc.LineScanController.CommunicationSetting. Getters lock cmc and read one field. Setters lock
 * cmc, fetch the whole setting, change one field and assign it back. Unlike the controller and
 * probe-head Ethernet classes, these setters leave the connection type unchanged.
 */
using Vallerix.Cmm.Driver.Devices;

namespace Vallerix.Cmm.Driver.v400.Properties.Configuration.Devices.LineScanController.Connection.Ethernet
{
    class Ethernet : Property
    {
        public Ethernet(Vallerix.Cmm.Driver.Devices.Cmc cmc) : base (cmc) {
           
        }

        public string IP {
            get {
                string ip = "";
                lock (cmc) {
                      ip = cmc.LineScanController.CommunicationSetting.Connection.Ethernet.IP;
                }
                
                return ip;
            }

            set {
                global::Vallerix.Cmm.Server.Interface.Properties.Configuration.Devices.LineScanController.LineScanController comSettings;
                // Keeping fetch, change and write-back in one lock stops another writer that locks
                // cmc from replacing the setting between the read and the assignment, which would
                // drop this IP.
                lock (cmc) {
                    comSettings = cmc.LineScanController.CommunicationSetting;
                    comSettings.Connection.Ethernet.IP = value;
                    cmc.LineScanController.CommunicationSetting = comSettings;
                }
            }
        }

        public int Port {
            get {
                int port = 0;
                lock (cmc)
                {
                    port = cmc.LineScanController.CommunicationSetting.Connection.Ethernet.Port;
                }

                return port;
            }

            set
            {
                global::Vallerix.Cmm.Server.Interface.Properties.Configuration.Devices.LineScanController.LineScanController comSettings;
                lock (cmc)
                {
                    comSettings = cmc.LineScanController.CommunicationSetting;
                    comSettings.Connection.Ethernet.Port = value;
                    cmc.LineScanController.CommunicationSetting = comSettings;
                }
            }
        }
    }
}
