/*
 * Reads and writes the probe head's Ethernet IP and port in cmc.ProbeHead.CommunicationSetting.
 * Every access locks cmc.ProbeHead rather than cmc, so it is serialised with the other probe-head
 * connection accessors but not with code that locks only cmc. Setters fetch the setting, force the
 * connection type to Ethernet, change one field and assign the setting back.
 */
using System;
using Vallerix.Cmm.Driver.Devices;

namespace Vallerix.Cmm.Driver.v400.Properties.Configuration.Devices.ProbeHead.Connection.Ethernet
{
    class Ethernet : Property
    {
        public Ethernet(Vallerix.Cmm.Driver.Devices.Cmc cmc) : base(cmc) { 
            
        }

        public string IP {
            get {
                string ip = "";
                lock (cmc.ProbeHead) {
                    // The member is cast to the server-side Ethernet type to reach IP. A different
                    // runtime type makes the cast throw InvalidCastException.
                    ip = ((global::Vallerix.Cmm.Server.Interface.Properties.Base.Ethernet.Ethernet)cmc.ProbeHead.CommunicationSetting.Connection.Ethernet).IP;
                }

                return ip;
            }

            set { 
                global::Vallerix.Cmm.Server.Interface.Properties.Configuration.Devices.ProbeHead.ProbeHead comSettings;
                lock (cmc.ProbeHead) { 
                    comSettings = cmc.ProbeHead.CommunicationSetting;
                    comSettings.Connection.Type = (int)ConnectionTypes.Ethernet;
                    ((global::Vallerix.Cmm.Server.Interface.Properties.Base.Ethernet.Ethernet)comSettings.Connection.Ethernet).IP = value;
                    cmc.ProbeHead.CommunicationSetting = comSettings;
                }
            }
        }

        public int Port {
            get {
                int port = 0;
                lock (cmc.ProbeHead) {
                    port = ((global::Vallerix.Cmm.Server.Interface.Properties.Base.Ethernet.Ethernet)cmc.ProbeHead.CommunicationSetting.Connection.Ethernet).Port;
                }

                return port;
            }

            // Example: setting Port while the probe head uses Rs232 stores the new port and
            // switches the type to Ethernet in the same write-back.
            set { 
                global::Vallerix.Cmm.Server.Interface.Properties.Configuration.Devices.ProbeHead.ProbeHead comSettings;
                lock (cmc.ProbeHead) { 
                    comSettings = cmc.ProbeHead.CommunicationSetting;
                    comSettings.Connection.Type = (int)ConnectionTypes.Ethernet;
                    ((global::Vallerix.Cmm.Server.Interface.Properties.Base.Ethernet.Ethernet)comSettings.Connection.Ethernet).Port = value;
                    cmc.ProbeHead.CommunicationSetting = comSettings;
                }
            }
        }
    }
}
