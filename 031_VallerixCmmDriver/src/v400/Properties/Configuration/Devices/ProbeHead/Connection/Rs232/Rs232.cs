/*
 * Reads and writes the probe head's serial settings (port name, baud rate, handshake and linefeed)
 * in cmc.ProbeHead.CommunicationSetting, locking cmc.ProbeHead for each access. Every setter
 * fetches the whole setting, forces the connection type to Rs232, changes one field and assigns
 * the setting back, so writing any serial field also selects the serial connection. Baud,
 * Handshake and Linefeed wrap the field change and the write-back in a catch that discards any
 * exception.
 */
using System;
using Vallerix.Cmm.Driver.Devices;

namespace Vallerix.Cmm.Driver.v400.Properties.Configuration.Devices.ProbeHead.Connection.Rs232
{
    class Rs232 : Property
    {
        public Rs232(Vallerix.Cmm.Driver.Devices.Cmc cmc) : base(cmc) { 
            
        }

        public string Port {
            get {
                string port = "";
                lock (cmc.ProbeHead) {
                    // The Rs232 member is cast to the server-side Rs232 type to reach Port. The
                    // cast throws InvalidCastException if the member holds another type.
                    port = ((global::Vallerix.Cmm.Server.Interface.Properties.Base.Rs232.Rs232)cmc.ProbeHead.CommunicationSetting.Connection.Rs232).Port;
                }

                return port;
            }

            set { 
                global::Vallerix.Cmm.Server.Interface.Properties.Configuration.Devices.ProbeHead.ProbeHead comSettings;
                lock (cmc.ProbeHead) { 
                    comSettings = cmc.ProbeHead.CommunicationSetting;
                    comSettings.Connection.Type = (int)ConnectionTypes.Rs232;
                    ((global::Vallerix.Cmm.Server.Interface.Properties.Base.Rs232.Rs232)comSettings.Connection.Rs232).Port = value;
                    cmc.ProbeHead.CommunicationSetting = comSettings;
                }
            }
        }

        /// <summary>
        /// Baud maps onto the Baudrate field, and the value passes through as a plain int with no
        /// translation here.
        /// </summary>
        public int Baud {
            get {
                int baud = 0;
                lock (cmc.ProbeHead) {
                    baud = ((global::Vallerix.Cmm.Server.Interface.Properties.Base.Rs232.Rs232)cmc.ProbeHead.CommunicationSetting.Connection.Rs232).Baudrate;
                }

                return baud;
            }

            set {
                global::Vallerix.Cmm.Server.Interface.Properties.Configuration.Devices.ProbeHead.ProbeHead comSettings;
                lock (cmc.ProbeHead) { 
                    comSettings = cmc.ProbeHead.CommunicationSetting;
                    // The type change sits before the try. If the baud assignment throws, control
                    // jumps past the write-back line, so this setter assigns nothing back to cmc.
                    comSettings.Connection.Type = (int)ConnectionTypes.Rs232;
                    try {
                        ((global::Vallerix.Cmm.Server.Interface.Properties.Base.Rs232.Rs232)comSettings.Connection.Rs232).Baudrate = value;
                        cmc.ProbeHead.CommunicationSetting = comSettings;
                    } catch { }
                }
            }
        }

        public int Handshake {
            get {
                int handshake = 0;
                lock (cmc.ProbeHead) {
                    handshake = ((global::Vallerix.Cmm.Server.Interface.Properties.Base.Rs232.Rs232)cmc.ProbeHead.CommunicationSetting.Connection.Rs232).Handshake;
                }

                return handshake;
            }

            set {
                global::Vallerix.Cmm.Server.Interface.Properties.Configuration.Devices.ProbeHead.ProbeHead comSettings;
                lock (cmc.ProbeHead) { 
                    comSettings = cmc.ProbeHead.CommunicationSetting;
                    comSettings.Connection.Type = (int)ConnectionTypes.Rs232;
                    // Any exception from the handshake assignment or the write-back is discarded.
                    // The caller gets no error and cannot tell whether the value was stored.
                    try {
                        ((global::Vallerix.Cmm.Server.Interface.Properties.Base.Rs232.Rs232)comSettings.Connection.Rs232).Handshake = value;
                        cmc.ProbeHead.CommunicationSetting = comSettings;
                    } catch { }
                }
            }
        }

        public bool Linefeed {
            get {
                bool linefeed = false;
                lock (cmc.ProbeHead) {
                    // Linefeed is read without the cast used for Port, Baudrate and Handshake.
                    linefeed = cmc.ProbeHead.CommunicationSetting.Connection.Rs232.Linefeed;
                }

                return linefeed;
            }

            set {
                global::Vallerix.Cmm.Server.Interface.Properties.Configuration.Devices.ProbeHead.ProbeHead comSettings;
                lock (cmc.ProbeHead) { 
                    comSettings = cmc.ProbeHead.CommunicationSetting;
                    comSettings.Connection.Type = (int)ConnectionTypes.Rs232;
                    try {
                        comSettings.Connection.Rs232.Linefeed = value;
                        cmc.ProbeHead.CommunicationSetting = comSettings;
                    }catch { }
                }
            }
        }
    }
}
