/*
 * Gives read-write access to the controller's serial port name inside
 * cmc.Controller.Communication.CommunicationSetting, locking cmc for each access.
 */
using System;
using Vallerix.Cmm.Driver.Devices;

namespace Vallerix.Cmm.Driver.v400.Properties.Configuration.Devices.Controller.Connection.Rs232
{
    class Rs232 : Property
    {
        public Rs232(Vallerix.Cmm.Driver.Devices.Cmc cmc) :base(cmc) { 
            
        }

        public string Port {
            get { 
                string port = "";
                lock(cmc) {
                    port = ((global::Vallerix.Cmm.Server.Interface.Properties.Base.Rs232.Rs232)cmc.Controller.Communication.CommunicationSetting.Connection.Rs232).Port;
                }

                return port;
            }

            // Setting the port forces the connection type to Rs232 before the port name is stored,
            // and both go back to cmc in one assignment. Naming a port therefore also makes Rs232
            // the selected controller connection.
            set
            {
                global::Vallerix.Cmm.Server.Interface.Properties.Configuration.Devices.Controller.Controller comSetting;
                lock (cmc)
                {
                    comSetting = cmc.Controller.Communication.CommunicationSetting;
                    comSetting.Connection.Type = (int)ConnectionTypes.Rs232;
                    ((global::Vallerix.Cmm.Server.Interface.Properties.Base.Rs232.Rs232)comSetting.Connection.Rs232).Port = value;
                    cmc.Controller.Communication.CommunicationSetting = comSetting;
                }
            }
        }
    }
}
