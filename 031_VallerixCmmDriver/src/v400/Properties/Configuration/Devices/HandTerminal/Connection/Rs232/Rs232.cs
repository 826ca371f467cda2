/*
 * Reads and writes the hand terminal's serial port name and baud rate within
 * cmc.HandTerminal.CommunicationSetting, under the same cmc.HandTerminal lock the Ethernet class
 * takes. Each setter fetches the setting, sets Connection.Type to 0, changes one field and assigns
 * the setting back.
 */
using Vallerix.Cmm.Server.Interface.Properties.Base.Rs232;

namespace Vallerix.Cmm.Driver.v400.Properties.Configuration.Devices.HandTerminal.Connection.Rs232
{
    internal class Rs232: Property
    {
        public Rs232(Vallerix.Cmm.Driver.Devices.Cmc cmc) : base(cmc)
        {

        }

        public string Port
        {
            get
            {
                string theValue = "";
                lock (cmc.HandTerminal)
                {
                    theValue = cmc.HandTerminal.CommunicationSetting.Connection.Rs232.Port;
                }
                return theValue;
            }
            set
            {
                lock (cmc.HandTerminal)
                {
                    Vallerix.Cmm.Server.Interface.Properties.Configuration.Devices.HandTerminal.HandTerminal ht = cmc.HandTerminal.CommunicationSetting;
                    ht.Connection.Type = 0;
                    ht.Connection.Rs232.Port = value;
                    cmc.HandTerminal.CommunicationSetting = ht;
                }
            }
        }

        public int Baud
        {
            get
            {
                int theValue = 0;
                lock (cmc.HandTerminal)
                {
                    // The Baud property maps to the setting's Baudrate field.
                    theValue = cmc.HandTerminal.CommunicationSetting.Connection.Rs232.Baudrate;
                }
                return theValue;
            }
            set
            {
                lock (cmc.HandTerminal)
                {
                    Vallerix.Cmm.Server.Interface.Properties.Configuration.Devices.HandTerminal.HandTerminal ht = cmc.HandTerminal.CommunicationSetting;
                    // The type is set before the try block, so it is already changed on the
                    // fetched object even if the baud-rate assignment fails.
                    ht.Connection.Type = 0;
                    // If assigning Baudrate throws, the exception is discarded and the setting is
                    // not assigned back through CommunicationSetting, so the setter returns
                    // without raising anything.
                    try
                    {
                        ht.Connection.Rs232.Baudrate = value;
                        cmc.HandTerminal.CommunicationSetting = ht;
                    }
                    catch
                    {
                    }
                }
            }
        }
    }
}
