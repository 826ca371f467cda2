/*
 * Reads and writes the controller's Ethernet parameters (IP, port and two timeouts) in
 * cmc.Controller.Communication.CommunicationSetting. Every getter locks cmc and reads one field.
 * Every setter locks cmc, fetches the whole setting, forces its connection type to Ethernet,
 * changes the one field and assigns the setting back. Writing any of these fields therefore also
 * selects Ethernet as the controller's connection.
 */
using System;
using Vallerix.Cmm.Driver.Devices;

namespace Vallerix.Cmm.Driver.v400.Properties.Configuration.Devices.Controller.Connection.Ethernet
{
    class Ethernet : Property
    {
        public Ethernet(Vallerix.Cmm.Driver.Devices.Cmc cmc) :base (cmc) { 
            
        }

        public string IP {
            get {
                string ip = "";
                lock (cmc)
                {
                    // The Ethernet member is cast to the server-side Ethernet type to reach IP. If
                    // it holds another runtime type, the cast throws InvalidCastException.
                    ip = ((global::Vallerix.Cmm.Server.Interface.Properties.Base.Ethernet.Ethernet)cmc.Controller.Communication.CommunicationSetting.Connection.Ethernet).IP;
                }

                return ip;
            }

            // Example: with the connection type at Rs232, setting IP leaves the type at Ethernet
            // and the new IP stored, both in a single write-back.
            set {
                global::Vallerix.Cmm.Server.Interface.Properties.Configuration.Devices.Controller.Controller comSetting;
                // Fetch, change and write-back all happen under one lock on cmc. Another accessor
                // that locks cmc therefore cannot write its own copy of the setting in between and
                // overwrite this change.
                lock (cmc) { 
                    comSetting = cmc.Controller.Communication.CommunicationSetting;
                    comSetting.Connection.Type = (int)ConnectionTypes.Ethernet;
                    ((global::Vallerix.Cmm.Server.Interface.Properties.Base.Ethernet.Ethernet)comSetting.Connection.Ethernet).IP = value;
                    cmc.Controller.Communication.CommunicationSetting = comSetting;
                }
            }
        }

        public int Port {
            get {
                int port = 0;
                lock (cmc)
                {
                    port = ((global::Vallerix.Cmm.Server.Interface.Properties.Base.Ethernet.Ethernet)cmc.Controller.Communication.CommunicationSetting.Connection.Ethernet).Port;
                }

                return port;
            }

            set
            {
                global::Vallerix.Cmm.Server.Interface.Properties.Configuration.Devices.Controller.Controller comSetting;
                lock (cmc)
                {
                    comSetting = cmc.Controller.Communication.CommunicationSetting;
                    comSetting.Connection.Type = (int)ConnectionTypes.Ethernet;
                    ((global::Vallerix.Cmm.Server.Interface.Properties.Base.Ethernet.Ethernet)comSetting.Connection.Ethernet).Port = value;
                    cmc.Controller.Communication.CommunicationSetting = comSetting;
                }
            }
        }

        /// <summary>
        /// Unlike IP and Port, the timeouts are read straight from the Ethernet member without the
        /// cast.
        /// </summary>
        public int HTimeout {
            get {
                int timeout = 0;
                lock (cmc) {
                    timeout = cmc.Controller.Communication.CommunicationSetting.Connection.Ethernet.HTimeout;
                }

                return timeout;
            }

            set
            {
                global::Vallerix.Cmm.Server.Interface.Properties.Configuration.Devices.Controller.Controller comSetting;
                lock (cmc) {
                    comSetting = cmc.Controller.Communication.CommunicationSetting;
                    // Ethernet is selected before the timeout changes, and both go back to cmc in
                    // the same assignment.
                    comSetting.Connection.Type = (int)ConnectionTypes.Ethernet;
                    comSetting.Connection.Ethernet.HTimeout = value;
                    cmc.Controller.Communication.CommunicationSetting = comSetting;
                }
            }
        }

        public int PTimeout {
            get {
                int timeout = 0;
                lock (cmc)
                {
                    timeout = cmc.Controller.Communication.CommunicationSetting.Connection.Ethernet.PTimeout;
                }

                return timeout;
            }

            set
            {
                global::Vallerix.Cmm.Server.Interface.Properties.Configuration.Devices.Controller.Controller comSetting;
                lock (cmc)
                {
                    comSetting = cmc.Controller.Communication.CommunicationSetting;
                    comSetting.Connection.Type = (int)ConnectionTypes.Ethernet;
                    comSetting.Connection.Ethernet.PTimeout = value;
                    cmc.Controller.Communication.CommunicationSetting = comSetting;
                }
            }
        }
    }
}
