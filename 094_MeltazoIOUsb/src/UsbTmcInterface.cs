/*
 * Drives one interface of a USB TMC device: it checks that interface's descriptors and
 * capabilities, opens its bulk and interrupt endpoints, and moves device-dependent messages over
 * them. Setup is lazy: the constructors only store the device and index, and EnsureInitialized
 * does the hardware work on the first send, receive or capability query. A shared busy flag lets
 * only one send or receive run at a time, and every send reuses the tag counter and write buffer
 * built during setup. When an interrupt IN pipe exists, an asynchronous read raises
 * NotificationReceived. Dispose releases the endpoints but not the device.
 */
using System;
using System.Text;
using System.Threading;

namespace Meltazo.IO.Usb
{
    public partial class UsbTmcInterface : IDisposable
    {
        /// <summary>
        /// The index must be non-negative and is matched against InterfaceNumber in the
        /// configuration descriptors during initialization, not here.
        /// </summary>
        public UsbTmcInterface(UsbTmcDevice device, int interfaceIndex)
        {
            HelpConstructor(device, interfaceIndex);
        }

        public UsbTmcInterface(UsbTmcDevice device)
        {
            HelpConstructor(device, 0);
        }

        /// <summary>
        /// Releases the interrupt reader, then bulk IN, then bulk OUT, nulling each so a second
        /// Dispose finds nothing left to release. The UsbTmcDevice passed to the constructor is not
        /// disposed here.
        /// </summary>
        private void Cleanup()
        {
            System.Diagnostics.Trace.WriteLine("UsbTmcInterface::~UsbTmcInterface");

            if (m_intReader != null)
            {
                ((IDisposable)m_intReader).Dispose();
            }
            m_intReader = null;

            if (m_bulkIN != null)
            {
                ((IDisposable)m_bulkIN).Dispose();
            }
            m_bulkIN = null;

            if (m_bulkOUT != null)
            {
                ((IDisposable)m_bulkOUT).Dispose();
            }
            m_bulkOUT = null;
        }

        protected virtual void Dispose(bool disposing)
        {
            if (disposing)
            {
                Cleanup();
            }
        }

        public void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
        }

        /// <summary>
        /// Sends count bytes from offset as one device-dependent message, fragmented by
        /// SendDevDepMsgCore. A call made while another send or receive runs throws instead of
        /// waiting. Initialization runs before the argument checks, so an unconfigured device is
        /// reported first, and count is checked before buffer, so a null buffer with count 0
        /// reports count.
        /// </summary>
        public void SendDevDepMsg(byte[] buffer, int offset, int count)
        {
            UsbIOException ex1 = null;

            // The busy check sits outside the try, so a rejected caller never reaches the finally
            // and cannot clear the flag held by the running call.
            if (Interlocked.CompareExchange(ref m_isBusy, 1, 0) == 1)
            {
                throw new InvalidOperationException(UsbTmcResourceManager.GetString("InvalidOperation_Busy"));
            }

            try
            {
                EnsureInitialized();

                if (this.TalkOnly)
                {
                    throw new InvalidOperationException(UsbTmcResourceManager.GetString("InvalidOperation_DeviceTalkOnly"));
                }

                if (count <= 0)
                {
                    throw new ArgumentOutOfRangeException("count", UsbTmcResourceManager.GetString("ArgumentOutOfRange_PosNum"));
                }

                if (offset < 0)
                {
                    throw new ArgumentOutOfRangeException("offset", UsbTmcResourceManager.GetString("ArgumentOutOfRange_NeedNonNegNum"));
                }

                if (buffer == null)
                {
                    throw new ArgumentNullException("buffer");
                }

                // Example: a 10-byte buffer with offset 4 and count 7 needs 11 bytes and is
                // rejected.
                if (buffer.Length < (offset + count))
                {
                    throw new ArgumentException(UsbTmcResourceManager.GetString("Argument_InvalidOffLen"), "offset");
                }

                SendDevDepMsgCore(buffer, offset, count);
            }
            catch (UsbIOException ex)
            {
                ex1 = ex;

                // A UsbIOException carrying one of these three Error codes is absorbed and the
                // send returns normally; any other code is rethrown.
                if (((int)ex1.Error != unchecked((int)0xE0000005)) &&
                    ((int)ex1.Error != unchecked((int)0xE0007000)) &&
                    ((int)ex1.Error != unchecked((int)0xE000100A)))
                {
                    throw;
                }
            }
            finally
            {
                // Runs on success and on every exception raised after the flag was taken, so a
                // failed transfer doesn't leave the interface busy.
                m_isBusy = 0;
            }

        }

        /// <summary>
        /// Mirrors SendDevDepMsg with the same busy guard and argument checks, but refuses
        /// listen-only interfaces and hands the transfer to RecvDevDepMsgCore. It returns that
        /// method's count, or 0 when one of the three absorbed error codes is caught.
        /// </summary>
        public int RecvDevDepMsg(byte[] buffer, int offset, int count)
        {
            UsbIOException ex1 = null;
            int bytesRead = 0;

            if (Interlocked.CompareExchange(ref m_isBusy, 1, 0) == 1)
            {
                throw new InvalidOperationException(UsbTmcResourceManager.GetString("InvalidOperation_Busy"));
            }

            try
            {
                EnsureInitialized();

                if (this.ListenOnly)
                {
                    throw new InvalidOperationException(UsbTmcResourceManager.GetString("InvalidOperation_DeviceListenOnly"));
                }

                if (count <= 0)
                {
                    throw new ArgumentOutOfRangeException("count", UsbTmcResourceManager.GetString("ArgumentOutOfRange_PosNum"));
                }

                if (offset < 0)
                {
                    throw new ArgumentOutOfRangeException("offset", UsbTmcResourceManager.GetString("ArgumentOutOfRange_NeedNonNegNum"));
                }

                if (buffer == null)
                {
                    throw new ArgumentNullException("buffer");
                }

                if (buffer.Length < (offset + count))
                {
                    throw new ArgumentException(UsbTmcResourceManager.GetString("Argument_InvalidOffLen"), "offset");
                }

                bytesRead = RecvDevDepMsgCore(buffer, offset, count);
            }
            catch (UsbIOException ex)
            {
                ex1 = ex;

                if (((int)ex1.Error != unchecked((int)0xE0000005)) &&
                    ((int)ex1.Error != unchecked((int)0xE0007000)) &&
                    ((int)ex1.Error != unchecked((int)0xE000100A)))
                {
                    throw;
                }
            }
            finally
            {
                m_isBusy = 0;
            }

            return bytesRead;
        }

        /// <summary>
        /// Reading CanPulseIndicator may initialize the interface first; any status other than
        /// Success becomes InvalidOperationException. It doesn't take the busy flag, so it can run
        /// alongside a transfer.
        /// </summary>
        public void PulseIndicator()
        {
            if (!this.CanPulseIndicator)
            {
                throw new NotSupportedException(UsbTmcResourceManager.GetString("NotSupported_PulseIndicator"));
            }

            UsbTmcStatus status = Device.PulseIndicator(m_idxInterface);

            if (UsbTmcStatus.Success != status)
            {
                throw new InvalidOperationException(UsbTmcResourceManager.GetString("InvalidOperation_PulseIndicatorError"));
            }
        }

        /// <summary>
        /// Read without a lock, so the value may already be stale when the caller acts on it.
        /// </summary>
        public bool IsBusy
        {
            get { return (m_isBusy != 0); }
        }

        /// <summary>
        /// Holds the MaximumTransferSize of the last pipe on this interface seen during
        /// initialization; SendDevDepMsgCore derives its fragment size from it.
        /// </summary>
        public UInt32 MaxTransferSize
        {
            get
            {
                EnsureInitialized();
                return m_maxTransferSize;
            }
        }

        /// <summary>
        /// Doesn't initialize; it reports 0 until an interrupt reader exists.
        /// </summary>
        public virtual int DetectedErrors
        {
            get
            {
                return ((null != m_intReader) ? m_intReader.DetectedErrors : 0);
            }
        }

        /// <summary>
        /// Reading this or the capability properties below may run full initialization and throw
        /// for the same reasons EnsureInitialized does.
        /// </summary>
        public bool TalkOnly
        {
            get
            {
                EnsureInitialized();
                return m_talkOnly;
            }
        }

        public bool ListenOnly
        {
            get
            {
                EnsureInitialized();
                return m_listenOnly;
            }
        }

        public bool SupportsTermChar
        {
            get
            {
                EnsureInitialized();
                return m_supportsTermChar;
            }
        }

        public bool CanPulseIndicator
        {
            get
            {
                EnsureInitialized();
                return m_canPulseIndicator;
            }
        }

        public virtual bool CanStream
        {
            get
            {
                return false;
            }
        }

        /// <summary>
        /// These endpoint accessors don't initialize, so each returns null before the first
        /// initializing call and after Dispose.
        /// </summary>
        public virtual EndpointBase BulkInEndpoint
        {
            get { return (EndpointBase)m_bulkIN; }
        }

        public virtual EndpointBase BulkOutEndpoint
        {
            get { return (EndpointBase)m_bulkOUT; }
        }

        public virtual EndpointBase InterruptInEndpoint
        {
            get { return ((m_intReader != null) ? m_intReader.Endpoint : null); }
        }

        public bool TermCharEnabled
        {
            get { return m_termCharEnabled; }
            set { m_termCharEnabled = value; }
        }

        public Byte TermChar
        {
            get { return m_termChar; }
            set { m_termChar = value; }
        }

        public event EventHandler<NotificationReceivedEventArgs> NotificationReceived;

        /// <summary>
        /// Copying the delegate to a local means a handler removed on another thread between the
        /// null check and the call can't cause a NullReferenceException.
        /// </summary>
        protected void raise_NotificationReceived(object sender, NotificationReceivedEventArgs e)
        {
            EventHandler<NotificationReceivedEventArgs> handler = NotificationReceived;
            if (handler != null)
            {
                handler(sender, e);
            }
        }

        /// <summary>
        /// Serves as the interrupt reader's completion callback: it wraps the buffer and byte count
        /// in event arguments, raises the event with this interface as sender, and returns false to
        /// the reader.
        /// </summary>
        protected virtual Boolean OnNotificationReceived(byte[] buffer, int bytesRead)
        {
            NotificationReceivedEventArgs args = null;
            args = new NotificationReceivedEventArgs(buffer, bytesRead);
            raise_NotificationReceived(this, args);

            return false;
        }

        /// <summary>
        /// Runs once per instance; after it succeeds, later calls return at once. It refuses a
        /// device whose configuration value is 0, reads the configuration, fetches capabilities,
        /// validates the interface, then prepares each pipe whose InterfaceNumber matches. Any
        /// failing step throws before m_initialised is set.
        /// </summary>
        protected void EnsureInitialized()
        {
            if (m_initialised)
            {
                return;
            }

            if (0 == Device.GetConfiguration())
            {
            	throw new InvalidOperationException(UsbTmcResourceManager.GetString("InvalidOperation_DeviceNotConfigured"));
            }

            UInt32 idxPipe;
            UsbIOConfigurationInfo info = Device.GetConfigurationInfo();
            GetDeviceCapabilities();
            CheckInterfaceProtocol(m_idxInterface, info);

            for (idxPipe = 0; idxPipe < info.NumberOfPipes; ++idxPipe)
            {
                UsbIOPipeConfigurationInfo pipeInfo = info[(int) idxPipe];

                if (pipeInfo.InterfaceNumber == m_idxInterface)
                {
                    PrepareEndpoint(pipeInfo);
                    // Overwritten for each matching pipe, so the last one in descriptor order
                    // decides the value.
                    m_maxTransferSize = pipeInfo.MaximumTransferSize;
                }
            }

            // Resetting to 0 makes 0x01 the first tag GetNextTag hands out.
            m_currentTag = 0;

            m_initialised = true;

            //
            // we should only do the following after we know what configuration
            // the device is in, and what interface we are using
            //
            if (null != m_intReader)
            {
                // Started after m_initialised is set, so a notification handler that reads the
                // capability properties returns at once from EnsureInitialized instead of running
                // setup again.
                m_intReader.BeginRead(new TransferCompleteCallback(OnNotificationReceived), null, null);
            }
        }

        /// <summary>
        /// Searches the interface list for an entry whose InterfaceNumber equals interfaceIndex and
        /// throws ArgumentOutOfRangeException if none matches. It then accepts only two or three
        /// pipes, so an interface with 1 or 4 pipes throws ArgumentException.
        /// </summary>
        protected virtual void CheckInterfaceProtocol(int interfaceIndex, UsbIOConfigurationInfo info)
        {
            uint idxInterface;
            bool foundInterface = false;
            UsbIOInterfaceConfigurationInfo interfaceInfo = new UsbIOInterfaceConfigurationInfo();

            for (idxInterface = 0; idxInterface < info.NumberOfInterfaces; ++idxInterface)
            {
                interfaceInfo = info.get_InterfaceInfo((int) idxInterface);

                if (interfaceInfo.InterfaceNumber == interfaceIndex)
                {
                    foundInterface = true;
                    break;
                }
            }

            if (!foundInterface)
            {
                throw new ArgumentOutOfRangeException(UsbTmcResourceManager.GetString("ArgumentOutOfRange_InterfaceNotFound"));
            }

            //
            // we don't want to get into bi-directional endpoints, so we won't accept
            // interface descriptors that have more than two endpoints (bulk IN,
            // bulk OUT, and optional interrupt IN)
            //
            if (interfaceInfo.NumberOfPipes < 2 || interfaceInfo.NumberOfPipes > 3)
            {
                throw new ArgumentException(UsbTmcResourceManager.GetString("Argument_InterfaceHasInsufficientPipes"));
            }
        }

        /// <summary>
        /// Makes one GetCapabilities request for this interface and turns each flag into a bool by
        /// masking; a flag counts as set only when all of its bits are present. The term-char flag
        /// comes from the device capability field, and the other three come from the interface
        /// capability field.
        /// </summary>
        protected virtual void GetDeviceCapabilities()
        {
            int supportsTermChar;
            int listenOnly;
            int talkOnly;
            int canPulseIndicator;
            UsbTmcGetCapabilitiesResponse response = Device.GetCapabilities(m_idxInterface);

            supportsTermChar = ((UsbTmcDeviceCapabilities.SupportsTermChar ==
                (response.DeviceCapabilitiesW & UsbTmcDeviceCapabilities.SupportsTermChar)) ? 1 : 0);
            m_supportsTermChar = ((0 != supportsTermChar) ? true : false);

            listenOnly = ((UsbTmcInterfaceCapabilities.ListenOnly ==
                (response.InterfaceCapabilities & UsbTmcInterfaceCapabilities.ListenOnly)) ? 1 : 0);
            m_listenOnly = ((0 != listenOnly) ? true : false);

            talkOnly = ((UsbTmcInterfaceCapabilities.TalkOnly ==
                (response.InterfaceCapabilities & UsbTmcInterfaceCapabilities.TalkOnly)) ? 1 : 0);
            m_talkOnly = ((0 != talkOnly) ? true : false);

            canPulseIndicator = ((UsbTmcInterfaceCapabilities.SupportsIndicatorPulse ==
                (response.InterfaceCapabilities & UsbTmcInterfaceCapabilities.SupportsIndicatorPulse)) ? 1 : 0);
            m_canPulseIndicator = (0 != canPulseIndicator) ? true : false;
        }

        protected UsbTmcDevice Device
        {
            get { return m_device; }
            set { m_device = value; }
        }

        /// <summary>
        /// Accepts one interrupt pipe whose endpoint address has bit 7 (0x80) set, which in USB
        /// marks an IN endpoint; a second such pipe is rejected. The reader is created with the
        /// pipe's packet size.
        /// </summary>
        private void PrepareIntINEndpoint(UsbIOPipeConfigurationInfo pipeInfo)
        {
            if (pipeInfo.PipeType != UsbIOPipeType.Interrupt)
            {
                throw new ArgumentException(UsbTmcResourceManager.GetString("Argument_PipeMustBeInterrupt"));
            }

            if (0 == (pipeInfo.EndpointAddress & 0x80))
            {
                throw new ArgumentException(UsbTmcResourceManager.GetString("Argument_PipeDirectionMustBeIN"));
            }

            if (m_intReader != null)
            {
                throw new ArgumentException(UsbTmcResourceManager.GetString("Argument_TooManyInterruptINEndpoints"));
            }

            // The maximum transfer size must be a whole multiple of the packet size. Example: 4096
            // with packet size 64 passes; 100 with 64 leaves 36 and throws.
            if ((pipeInfo.MaximumTransferSize % pipeInfo.MaximumPacketSize) != 0)
            {
                throw new ArgumentException(UsbTmcResourceManager.GetString("Argument_MaximumPacketSizeMismatch"));
            }

            m_intReader = new AsyncEndpointReader(Device.DevicePathName, (int)pipeInfo.EndpointAddress, 1, (int)pipeInfo.MaximumPacketSize);
        }

        /// <summary>
        /// Applies the same checks to a bulk IN pipe and sizes m_readBuffer to the pipe's maximum
        /// transfer size.
        /// </summary>
        private void PrepareBulkINEndpoint(UsbIOPipeConfigurationInfo pipeInfo)
        {
            if (pipeInfo.PipeType != UsbIOPipeType.Bulk)
            {
                throw new ArgumentException(UsbTmcResourceManager.GetString("Argument_PipeMustBeBulk"));
            }

            if (0 == (pipeInfo.EndpointAddress & 0x80))
            {
                throw new ArgumentException(UsbTmcResourceManager.GetString("Argument_PipeDirectionMustBeIN"));
            }

            if (m_bulkIN != null)
            {
                throw new ArgumentException(UsbTmcResourceManager.GetString("Argument_TooManyBulkINEndpoints"));
            }

            if ((pipeInfo.MaximumTransferSize % pipeInfo.MaximumPacketSize) != 0)
            {
                throw new ArgumentException(UsbTmcResourceManager.GetString("Argument_MaximumPacketSizeMismatch"));
            }

            m_bulkIN = new UsbTmcReader(Device.DevicePathName, (byte)pipeInfo.EndpointAddress);
            m_readBuffer = new Byte[(int)pipeInfo.MaximumTransferSize];
        }

        /// <summary>
        /// Requires a bulk pipe with bit 7 of the address clear (OUT direction) and allocates
        /// m_writeBuffer at the maximum transfer size; every send builds its fragments in that one
        /// buffer.
        /// </summary>
        private void PrepareBulkOUTEndpoint(UsbIOPipeConfigurationInfo pipeInfo)
        {
            if (pipeInfo.PipeType != UsbIOPipeType.Bulk)
            {
                throw new ArgumentException(UsbTmcResourceManager.GetString("Argument_PipeMustBeBulk"));
            }

            if (0 != (pipeInfo.EndpointAddress & 0x80))
            {
                throw new ArgumentException(UsbTmcResourceManager.GetString("Argument_PipeDirectionMustBeOUT"));
            }

            if (m_bulkOUT != null)
            {
                throw new ArgumentException(UsbTmcResourceManager.GetString("Argument_TooManyBulkOUTEndpoints"));
            }

            if ((pipeInfo.MaximumTransferSize % pipeInfo.MaximumPacketSize) != 0)
            {
                throw new ArgumentException(UsbTmcResourceManager.GetString("Argument_MaximumPacketSizeMismatch"));
            }

            m_bulkOUT = new UsbTmcWriter(Device.DevicePathName, (byte)pipeInfo.EndpointAddress);
            m_writeBuffer = new Byte[(int)pipeInfo.MaximumTransferSize];
        }

        /// <summary>
        /// Stores the device and index without touching hardware; all descriptor and capability
        /// checks wait for EnsureInitialized.
        /// </summary>
        private void HelpConstructor(UsbTmcDevice device, int interfaceIndex)
        {
            if (null == device)
            {
                throw new ArgumentNullException("device");
            }
            if (interfaceIndex < 0)
            {
                throw new ArgumentOutOfRangeException("interfaceIndex", UsbTmcResourceManager.GetString("ArgumentOutOfRange_NeedNonNegNum"));
            }

            this.Device = device;
            m_idxInterface = interfaceIndex;
            m_isBusy = 0;
        }

        //
        // The following statement is taken from the USB TMC specification:
        //      The bTransferSize field indicates the number of bytes contained in the Bulk-OUT data
        //      block and is expressed in an unsigned integer. It does not include the number of bytes in the
        //      Bulk-OUT header or alignment bytes. All message data transferred from Host to Instrument
        //      must be in whole multiples of 4-bytes. This allows successful completion of Bulk-OUT
        //      aborts by the Instrument. If a transfer includes alignment bytes, the Host must include these
        //      bytes in the bTransferSize count but not include them in the bTransferSize. The bytes
        //      and meanings of the exceptions are defined in the Dev_DEP_MSG_OUT message type
        //      definition.
        //
        // As a result, we ensure the write buffer is 4-byte aligned,
        // and we return the number of bytes written, including the alignment padding
        //        
        private int AlignTransfer(int xferLength)
        {
            // Pads the length in m_writeBuffer with zero bytes up to the next multiple of 4.
            // Example: 13 leaves remainder 1, so bytes 13 to 15 are cleared and 16 is returned,
            // while 16 is returned unchanged. The buffer needs room for the padding past
            // xferLength.
            int numAlignBytes = xferLength % 4;

            if (numAlignBytes > 0)
            {
                numAlignBytes = (4 - numAlignBytes);
                Array.Clear(m_writeBuffer, xferLength, numAlignBytes);
                xferLength += numAlignBytes;
            }

            return xferLength;
        }

        //
        // The 'bTag' numbering rules:
        //      bTag values are only allowed to go from 0x01 to 0xFF.
        //      After a value of 0xFF is used, the next value of bTag shall be
        //      0x01.
        //
        // yes, this is 8-bit math and yes, the spec says this is the right way to do it.
        private byte GetNextTag()
        {
            // In the default unchecked context the increment wraps 0xFF to 0, and the check turns
            // that 0 into 0x01, so tags run 1 to 255 and then 1 again, never 0.
            m_currentTag ++;
            if (0 == m_currentTag)
            {
                m_currentTag = 0x01;
            }

            return m_currentTag;
        }

        /// <summary>
        /// Splits the message into fragments of at most MaxTransferSize minus 12 payload bytes,
        /// each placed after a header at the start of m_writeBuffer and written to bulk OUT. The
        /// header call gets 0 for every fragment but the last, which gets 1. Example:
        /// MaxTransferSize 64 allows 52 bytes, so count 120 goes out as 52, 52 and 16. Only the
        /// final fragment is padded by AlignTransfer.
        /// </summary>
        private void SendDevDepMsgCore(byte[] buffer, int offset, int count)
        {
            int fragmentSize, bytesRemaining;
            Int32 headerSize = (int) this.MaxTransferSize - 12;

            bytesRemaining = count;
            fragmentSize = 0;

            while (bytesRemaining > headerSize)
            {
                // The returned value serves as the offset where the payload starts, that is, the
                // header's length.
                fragmentSize = InsertDevDepMsgOUTHeader(headerSize, 0);
                System.Buffer.BlockCopy(buffer, offset, m_writeBuffer, fragmentSize, headerSize);
                fragmentSize += headerSize;
                this.m_bulkOUT.Write(m_writeBuffer, 0, fragmentSize);

                bytesRemaining -= headerSize;
                offset += headerSize;
            }

            fragmentSize = InsertDevDepMsgOUTHeader(bytesRemaining, 1);
            System.Buffer.BlockCopy(buffer, offset, m_writeBuffer, fragmentSize, bytesRemaining);
            fragmentSize += bytesRemaining;
            fragmentSize = AlignTransfer(fragmentSize);
            this.m_bulkOUT.Write(m_writeBuffer, 0, fragmentSize);

            // Checked once, after the last write; a halted bulk OUT endpoint becomes an
            // InvalidOperationException, which the UsbIOException handler in SendDevDepMsg doesn't
            // catch.
            if (((EndpointBase)m_bulkOUT).IsHaltSet())
            {
            	throw new InvalidOperationException(UsbTmcResourceManager.GetString("InvalidOperation_EndpointHalted"));
            }
        }

        /// <summary>
        /// Non-null only when the interface has an interrupt IN pipe, which is why members test it
        /// for null.
        /// </summary>
        private AsyncEndpointReader m_intReader = null;
        private UInt32 m_maxTransferSize;
        private bool m_talkOnly;
        private bool m_listenOnly;
        private bool m_canPulseIndicator;
        private bool m_supportsTermChar;
        private bool m_initialised = false;

        // synchronize reads and writes using this flag
        private int m_isBusy = 0;
        /// <summary>
        /// Holds the last tag handed out; 0 means none yet, since GetNextTag never returns 0.
        /// </summary>
        private byte m_currentTag;
        private int m_idxInterface;
        private UsbTmcWriter m_bulkOUT = null;
        private UsbTmcReader m_bulkIN = null;
        /// <summary>
        /// Holds the header, payload and padding of the fragment being sent.
        /// </summary>
        private byte[] m_writeBuffer;
        private byte[] m_readBuffer;
        private Boolean m_termCharEnabled = false;
        private Byte m_termChar = 0;
        private UsbTmcDevice m_device;
    }
}
