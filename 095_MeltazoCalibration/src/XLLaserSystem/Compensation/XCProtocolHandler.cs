using System;
using System.IO;
using System.Runtime.CompilerServices;

using Meltazo.IO.Usb;
using Meltazo.Calibration.XLLaserSystem.Properties;

namespace Meltazo.Calibration.XLLaserSystem.Compensation
{
    /// <summary>
    /// Handles the Meltazo USB Test and Measurement Class (TMC) control protocol for
    /// the Environmental Compensator (XC-80).
    /// </summary>
    public class XCProtocolHandler : IDisposable
    {
        #region Construction

        /// <summary>
        /// Creates a new <see cref="XCProtocolHandler"/> instance and initializes its associated resources.
        /// </summary>
        /// <param name="device">A <see cref="UsbTmcDevice"/> that represents a Meltazo XC-80 Environmental Compensator.</param>
        public XCProtocolHandler (UsbTmcDevice device)
        {
            if (device == null)
            {
                throw new ArgumentNullException("device");
            }
            
            m_syncObject = new Object();
            
            m_usbTmcInterface = new UsbTmcInterface(device);
            m_usbTmcInterface.NotificationReceived += this.OnNotificationReceived;
        }
        
        /// <summary>
        /// Finalize an instance of the <see cref="XCProtocolHandler "/> class.
        /// </summary>
        ~XCProtocolHandler ()
        {
            // Passing false means the interface is never touched from the finalizer thread. Only
            // an explicit Dispose releases it.
            this.Dispose(false);
        }
        
        #endregion
        
        #region IDisposable Members
		
        /// <summary>
        /// Releases all resources used by the <see cref="XCProtocolHandler"/> class.
        /// </summary>
        public void Dispose ()
        {
            this.Dispose(true);
            System.GC.SuppressFinalize(this);
        }
        
        /// <summary>
        /// Releases the unmanaged resources used by the <see cref="XCProtocolHandler"/> class and optionally releases the managed resources.
        /// </summary>
        /// <param name="disposing">
        ///   <c>true</c> to release both managed and unmanaged resources; <c>false</c> to release only unmanaged resources.
        /// </param>
        protected virtual void Dispose (Boolean disposing)
        {
            if (disposed == false)
            {
                if (disposing)
                {
                    lock (m_syncObject)
                    {
                        if (m_usbTmcInterface != null)
                        {
                            m_usbTmcInterface.Dispose();
                            m_usbTmcInterface = null;
                        }
                    }
                }
            }

            // Set outside the check, so repeated Dispose calls do nothing further.
            disposed = true;
        }
        
        #endregion
        
        #region XC-80 Events
        
        /// <summary>
        /// Occurs when an <see cref="XCSensorUpdate"/> notification is received from the Environmental Compensator.
        /// </summary>
        public event EventHandler<XCSensorUpdatedEventArgs> XCSensorUpdated
        {
            // Synchronized locks on this instance, which is a separate lock from m_syncObject.
            [MethodImpl(MethodImplOptions.Synchronized)]
            add
            {
                XCSensorUpdatedEvent += value;
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            remove
            {
                XCSensorUpdatedEvent -= value;
            }
        }

        /// <summary>
        /// Occurs when a failure event notification is received from the Environmental Compensator.
        /// </summary>
        public event EventHandler<XCFailedEventArgs> XCFailed
        {
            [MethodImpl(MethodImplOptions.Synchronized)]
            add
            {
                XCFailedEvent += value;
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            remove
            {
                XCFailedEvent -= value;
            }
        }
        
        #endregion

        #region XC-80 Commands
        
        /// <summary>
        /// Reads the sensor data from the specified sensor port.
        /// </summary>
        /// <param name="port">One of the <see cref="XCSensorPort"/> values that identifies the sensor port.</param>
        /// <returns>
        /// An <see cref="XCSensorUpdate"/> instance, or <b>null</b>.
        /// </returns>
        public XCSensorUpdate ReadSensorPort (XCSensorPort port)
        {
            // Holding the lock across the send and the receive keeps each command and its reply
            // together, so two threads cannot read each other's replies. The same lock keeps
            // Dispose from releasing the interface mid-exchange.
            lock (m_syncObject)
            {
                if (m_usbTmcInterface == null)
                {
                    return null;
                }

                // The port value is ORed into the low bits of GET_PORT (0x10). For example, a port
                // value of 0x04 gives command 0x14.
                XCCommandCodes command = (XCCommandCodes) ((Byte) port | (Byte) XCCommandCodes.GET_PORT);
                
                // BitConverter uses host byte order, which is little-endian on the usual Windows
                // targets, so 0x14 goes out as the four bytes 14 00 00 00.
                Byte[] sendBuffer = BitConverter.GetBytes((UInt32) command);
                
                m_usbTmcInterface.SendDevDepMsg(sendBuffer, 0, sendBuffer.Length);

                // The reply is fixed at 20 bytes: the echoed 4-byte command at 0, a type byte at 4
                // and the sensor payload from offset 5.
                Byte[] recvBuffer = new Byte[20];
                Int32 byteCount = m_usbTmcInterface.RecvDevDepMsg(recvBuffer, 0, recvBuffer.Length);

                // A short or long reply is rejected whole rather than parsed in part.
                if (byteCount != recvBuffer.Length)
                {
                    throw new InvalidDataException(Resources.InvalidData_IncorrectMsgLen);
                }
                
                XCCommandCodes recvCommand = (XCCommandCodes) BitConverter.ToUInt32(recvBuffer, 0);

                // The reply must echo the command just sent. Any other code means the reply does
                // not belong to this request.
                if (recvCommand != command)
                {
                    throw new InvalidDataException();
                }

                return CreateXCSensorUpdate(recvBuffer);
            }
        }
        
        /// <summary>
        /// Reads the elapsed time counter.
        /// </summary>
        /// <returns>An <see cref="ElapsedTimeRecord"/> structure containing the elapsed time.</returns>
        public ElapsedTimeRecord ReadElapsedTimeRecord ()
        {
            lock (m_syncObject)
            {
                if (m_usbTmcInterface == null)
                {
                    return new ElapsedTimeRecord();
                }

                XCCommandCodes command = XCCommandCodes.GET_USAGE;
                
                Byte[] sendBuffer = BitConverter.GetBytes((UInt32) command);
                
                m_usbTmcInterface.SendDevDepMsg(sendBuffer, 0 , sendBuffer.Length);
                
                // The reply is 14 bytes: the echoed command at 0, the quarter-second count at
                // 8..11 and the turn-on count at 12..13. Bytes 4..7 are not read.
                Byte[] recvBuffer = new Byte[14];
                Int32 byteCount = m_usbTmcInterface.RecvDevDepMsg(recvBuffer, 0 , recvBuffer.Length);

                if (byteCount != recvBuffer.Length)
                {
                    throw new InvalidDataException(Resources.InvalidData_IncorrectMsgLen);
                }
                
                XCCommandCodes recvCommand = (XCCommandCodes) BitConverter.ToUInt32(recvBuffer, 0);

                if (recvCommand != command)
                {
                    throw new InvalidDataException();
                }

                return CreateElapsedTimeRecord(recvBuffer);
            }
        }
        
        /// <summary>
        /// Reads the Environmental Compensator's version information.
        /// </summary>
        /// <param name="versionInfo">A <see cref="VersionInfoDictionary"/> containing the information.</param>
        public void ReadVersionInfo (VersionInfoDictionary versionInfo)
        {
            lock (m_syncObject)
            {
                if (m_usbTmcInterface == null)
                {
                    return;
                }

                XCCommandCodes command = XCCommandCodes.GET_VERSION_INFO;
                
                Byte[] sendBuffer = BitConverter.GetBytes((UInt32) command);
                
                m_usbTmcInterface.SendDevDepMsg(sendBuffer, 0 , sendBuffer.Length);
                
                Byte[] recvBuffer = new Byte[8];
                Int32 byteCount = m_usbTmcInterface.RecvDevDepMsg(recvBuffer, 0 , recvBuffer.Length);

                if (byteCount != recvBuffer.Length)
                {
                    throw new InvalidDataException(Resources.InvalidData_IncorrectMsgLen);
                }
                
                XCCommandCodes recvCommand = (XCCommandCodes) BitConverter.ToUInt32(recvBuffer, 0);
                
                if (recvCommand != command)
                {
                    throw new InvalidDataException();
                }
                
                UInt16 firmwareVersion = BitConverter.ToUInt16(recvBuffer, 4);
                
                // The word packs major in the top nibble, minor in the next nibble and patch in
                // the low byte. For example, 0x2305 gives 2.3.5.
                Int32 ptc = (firmwareVersion & 0x00FF);
                Int32 minor = (firmwareVersion & 0x0F00) >> 8;
                Int32 major = (firmwareVersion & 0xF000) >> 12;
                
                // A null versionInfo throws here, only after the exchange with the device is
                // complete.
                versionInfo["Firmware"] = new Version(major, minor, ptc);
                versionInfo["Pcb"] = new Version(recvBuffer[6], 0);
                versionInfo["Fpga"] = new Version(recvBuffer[7], 0);
            }
        }
        
        #endregion

        #region XC-80 Command Codes
        
        /// <summary>
        /// Specifies constant values for XC-80 commands passed using the <see cref="T:XCProtocolHandler"/> class.
        /// </summary>
        private enum XCCommandCodes
        {
            /// <summary>
            /// Identifies the command to read the elapsed time counter.
            /// </summary>
            GET_USAGE          = 0x01,
            /// <summary>
            /// Identifies the command to read the version information.
            /// </summary>
            GET_VERSION_INFO   = 0x03,
            /// <summary>
            /// Identifies the command to read sensor port data.
            /// </summary>
            GET_PORT           = 0x10,
            /// <summary>
            /// Identifies the command to read sensor port data from the ambient temperature sensor.
            /// </summary>
            GET_PORT_AT        = 0x10,
            /// <summary>
            /// Identifies the command to read sensor port data from the material temperature 1 sensor.
            /// </summary>
            GET_PORT_MT1       = 0x11,
            /// <summary>
            /// Identifies the command to read sensor port data from the material temperature 2 sensor.
            /// </summary>
            GET_PORT_MT2       = 0x12,
            /// <summary>
            /// Identifies the command to read sensor port data from the material temperature 3 sensor.
            /// </summary>
            GET_PORT_MT3       = 0x13,
            /// <summary>
            /// Identifies the command to read sensor port data from the air pressure sensor.
            /// </summary>
            GET_PORT_AP        = 0x14,
            /// <summary>
            /// Identifies the command to read sensor port data from the relative humidity sensor.
            /// </summary>
            GET_PORT_RH        = 0x15
        }
        
        /// <summary>
        /// Specifies constant values for XC-80 notifications passed using the <see cref="T:XCProtocolHandler"/> class.
        /// </summary>
        private enum XCNotificationCodes
        {
            /// <summary>
            /// Identifies the XC-80 sensor update event.
            /// </summary>
            NM_SENSOR_UPDATE   = 0x41,
            /// <summary>
            /// Identifies the XC-80 internal error event.
            /// </summary>
            NM_INTERNAL_ERROR  = 0x42
        }
        
        #endregion
        
        #region Utility
        
        private static XCSensorUpdate CreateXCSensorUpdate (Byte[] buffer)
        {
            Byte type = buffer[4];
            
            // Only a type byte of 1 is accepted as sensor data.
            if (type != 1)
            {
                throw new InvalidDataException();
            }
            
            XCCommandCodes command = (XCCommandCodes) BitConverter.ToUInt32(buffer, 0);
            
            // Clearing the GET_PORT bit undoes the OR done when the command was built. For
            // example, 0x14 gives port 0x04.
            XCSensorPort port = (XCSensorPort) (command & ~XCCommandCodes.GET_PORT);
            
            // The humidity port has its own payload class. Every other port is parsed as an
            // RcuSensorUpdate, and both read from offset 5.
            return (port != XCSensorPort.RH) ?
                new RcuSensorUpdate(buffer, 5) :
                new XCHumiditySensorUpdate(buffer, 5);
        }
        
        private static ElapsedTimeRecord CreateElapsedTimeRecord (Byte[] buffer)
        {
            // NOTE: Firmware provides the count in units of quarter seconds.
            Int32 tickCount = BitConverter.ToInt32(buffer, 8);
            // Dividing by 4.0 keeps the fraction. For example, 14401 ticks is 3600.25 seconds.
            Double seconds = tickCount / 4.0;
            TimeSpan elapsedTime = TimeSpan.FromSeconds(seconds);
            // Read as a signed 16-bit value and then widened to Int32.
            Int32 eventCount = BitConverter.ToInt16(buffer, 12);

            return new ElapsedTimeRecord(elapsedTime, eventCount);
        }

        private void OnXCSensorUpdated (XCSensorUpdatedEventArgs e)
        {
            // Copying to a local means an unsubscribe on another thread between the null check and
            // the call cannot cause a NullReferenceException.
            EventHandler<XCSensorUpdatedEventArgs> updated = XCSensorUpdatedEvent;
            
            if (updated != null)
            {
                updated(this, e);
            }
        }

        private void OnXCFailed (XCFailedEventArgs e)
        {
            EventHandler<XCFailedEventArgs> failed = XCFailedEvent;
            
            if (failed != null)
            {
                failed(this, e);
            }
        }

        private void OnNotificationReceived (object sender, NotificationReceivedEventArgs e)
        {
            XCNotificationCodes notificationCode = (XCNotificationCodes) e.Notify1;
            
            switch (notificationCode)
            {
                case XCNotificationCodes.NM_SENSOR_UPDATE:
                {
                    // Only the first byte of Notify2 is used here, as the port id.
                    XCSensorPort id = (XCSensorPort) e[0];
                    
                    OnXCSensorUpdated(new XCSensorUpdatedEventArgs(id));
                    
                    break;
                }
                case XCNotificationCodes.NM_INTERNAL_ERROR:
                {
                    XCErrorCode errorCode = (XCErrorCode) e[0];
                    
                    OnXCFailed(new XCFailedEventArgs(errorCode));
                    
                    break;
                }
                default:
                {
                    // An unknown code throws inside the notification handler, so the exception
                    // reaches whatever code raised NotificationReceived.
                    throw new InvalidDataException();
                }
            }
        }
        #endregion

        #region Private Declarations
        
        private UsbTmcInterface m_usbTmcInterface;
        
        private Object m_syncObject;
        private Boolean disposed;

        private EventHandler<XCSensorUpdatedEventArgs> XCSensorUpdatedEvent;
        private EventHandler<XCFailedEventArgs> XCFailedEvent;
        #endregion
    }
}
