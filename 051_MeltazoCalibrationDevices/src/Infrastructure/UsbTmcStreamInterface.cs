using System;
using System.Linq;
using System.Threading.Tasks;
using System.Threading;
using System.IO;
using Meltazo.IO.Usb;
using System.Globalization;
using System.Diagnostics.CodeAnalysis;


namespace Meltazo.Calibration.Devices.Infrastructure
{   
    /// <summary>
    /// This interface sets up the configuration for a USBTMC streaming interface.
    /// To use this class, simple construct an instance and call StartStreaming. You
    /// may access the data once StartStreaming is complete (one the data arrives), or 
    /// you can access it in realtime.
    /// </summary>    
    public class UsbTmcStreamInterface : IDisposable
    {	        
        private int m_maximumPacketSize;
        
        private byte m_expectedbTag;

        private Meltazo.IO.IEndianMarshaler m_endianMarshaler;

        private Meltazo.IO.Usb.IControlPipe m_device;
        private EndpointReader m_endpointReader;
        private bool disposed=false;

        [SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods", MessageId = "0")]
        public UsbTmcStreamInterface(BasePipeFactory pipeFactory, 
            string path, 
            int endpointAddress, 
            int maxTransferSize,
            int numberOfBuffers, 
            IO.IEndianMarshaler endianMarshaler) 
        {
            Guard.ArgumentNotNull(pipeFactory, "pipeFactory");

            m_device = pipeFactory.CreateControl(path);            
            var endpoint = pipeFactory.CreateReader(path, endpointAddress, maxTransferSize);
          
            m_endianMarshaler = endianMarshaler;
            // Packet size used to tell short packets, which end a transfer, from full ones.
            m_maximumPacketSize = 512;
            m_endpointReader = new EndpointReader(endpoint, maxTransferSize, numberOfBuffers);
        }

        /// <summary>
        /// Gets or sets the stream that captures the incoming packets.
        /// </summary>
        public System.IO.Stream Stream { get; private set; }

        /// <summary>
        /// Reads from the USBTMC stream until cancelled.
        /// </summary>        
        /// <exception cref="OperationCanceledException" />
        public Task StartStreaming(CancellationToken token)
        {
            // start streaming interface: 0x00 -> mode 1, 0x02 -> mode 2
            return this.StartStreaming(0, token);
        }

        /// <summary>
        /// Reads from the USBTMC stream until cancelled.
        /// </summary>
        /// <exception cref="OperationCanceledException" />
        public async Task StartStreaming(int mode, CancellationToken token)
        {
            // A new stream for each run, so data from an earlier run is not mixed in.
            Stream = new Meltazo.IO.BufferedStream();            
            // Device stream tags start at 1, matching the wrap rule in UpdatebTag.
            m_expectedbTag = 0x01;            

            // When the token is cancelled the device is asked to abort the bulk-in transfer;
            // errors from this are dropped so the callback never throws.
            token.Register(async () =>
            {                
                try
                {                    
                    // abort the bulk-in transfer
                    await StopStreamAsync().ConfigureAwaitWithDefault();
                }
                catch(Exception)
                {
                }
            });

            await ReadStreamAsync(mode).ConfigureAwaitWithDefault();

            // Turns an ended stream into OperationCanceledException when the end came from
            // cancellation.
            token.ThrowIfCancellationRequested();            
        }

        /// <summary>
        /// Indicates the desire to start the stream.
        /// </summary>
        /// <param name="value">The value representing the mode of the stream.</param>
        /// <returns>A task represeiting streaming data in from the device.</returns>
        private async Task ReadStreamAsync(int value)
        {
            // Reads are queued before the device is told to start, so the first packets have
            // buffers waiting.
            var inTask = m_endpointReader.StartReading(HandleTransfer);
  
            RequestStartStreaming(value);
            
            try
            {
                await inTask.ConfigureAwaitWithDefault();
            }
            catch(EndOfStreamException)
            {
                // silently eat this exception
            }
            catch(IOException)
            {
                // there is a problem with one of the buffers - this can happen sometimes
                // strictly speaking it should be handled better, not all the buffers
                // should be thrown away. However, attempting to address the core problem
                // was too time consuming hence a simpler solution is to reset the hardware
                // and reject this buffer. There is currently no need for flow control so
                // under normal operation this isn't a data loss situation.                                                  
            }            
        }

        private void UpdatebTag()
        {
            // update btag
            m_expectedbTag++;
            // Skips 0 on wrap, matching the tag rule on the send side.
            if (m_expectedbTag == 0x00)
            {
                m_expectedbTag = 0x01;
            }
        }

        private async Task CompleteAbortBulkIn()
        {
            // Polls every 100 ms until the device reports the abort is no longer pending; an
            // IOException counts as finished.
            while (!TryCheckAbortBulkIn())
            {
                await Task.Delay(100).ConfigureAwaitWithDefault();
            }
        }

        private bool TryCheckAbortBulkIn()
        {
            try
            {
                return CheckAbortBulkIn();
            }
            catch (IOException)
            {
                return true;
            }
        }

        private void InitiateAbortBulkIn()
        {
            byte[] buffer = new byte[2];

            var parameters = new UsbIOClassOrVendorRequest
            {
                Recipient = UsbIORequestRecipient.Endpoint,
                Type = UsbIORequestType.Class,
                Request = UsbTmcRequest.INITIATE_ABORT_BULK_IN,
                Index = (ushort)m_endpointReader.EndpointAddress,
                Value = m_expectedbTag
            };

            if (m_device.ClassOrVendorInRequest(parameters, buffer) < 1)
            {
                throw new InvalidDataException("invalid response for initiate abort bulk in");
            }

            // Only the first status byte is checked; anything but success stops the abort
            // sequence.
            if ((UsbTmcStatus)buffer[0x00] != UsbTmcStatus.StatusSuccess)
            {
                throw new InvalidOperationException("initiate abort bulk in failed");
            }
        }

        private bool CheckAbortBulkIn()
        {
            var buffer = new byte[0x08];

            var parameters = new UsbIOClassOrVendorRequest
            {
                Recipient = UsbIORequestRecipient.Endpoint,
                Type = UsbIORequestType.Class,
                Request = UsbTmcRequest.CHECK_ABORT_BULK_IN_STATUS,
                Index = (ushort)m_endpointReader.EndpointAddress
            };

            if (m_device.ClassOrVendorInRequest(parameters, buffer) < 1)
            {
                throw new InvalidDataException("invalid response for check abort bulk in");
            }

            var status = (UsbTmcStatus)buffer[0x00];

            // Pending means the abort is still in progress and should be polled again.
            if (status == UsbTmcStatus.StatusPending)
            {
                return false;
            }

            if (status != UsbTmcStatus.StatusSuccess)
            {
                throw new InvalidOperationException("abort bulk in failed");
            }

            return true;
        }

        private void RequestStartStreaming(int value)
        {
            var parameters = new UsbIOClassOrVendorRequest
            {
                Type = UsbIORequestType.Vendor,
                Request = UsbTmcMessageId.DEV_DEP_STREAM_IN,
                Recipient = UsbIORequestRecipient.Device,
                Index = (ushort)m_endpointReader.EndpointAddress,
                Value = (ushort)value,
            };
            
            // Vendor request with the endpoint address and mode in Index and Value; no data stage.
            m_device.ClassOrVendorOutRequest(parameters, null);
        }

        /// <summary>
        /// Asynchronous method to wait for the streaming to stop.
        /// </summary>
        /// <returns>A handle to the asynchronous wait on the termination event.</returns>
        private async Task StopStreamAsync()
        {
            try
            {
                // Ask the device to stop.

                InitiateAbortBulkIn();

                await CompleteAbortBulkIn().ConfigureAwaitWithDefault();
            }
            catch (IOException)
            {
                // ignore
            }
        }        

        private void HandleTransfer(byte[] buffer, int offset, int count)
        {
            Guard.BufferArgumentInvalid(buffer, offset, count);
            // Empty transfers carry no header and do not advance the expected tag.
            if (count == 0)
            {
                return;
            }

            // when zero bytes are launched from the device, the bTag remains
            // the same.

            var bTag = buffer[offset + 0x01];
            if (bTag != m_expectedbTag)
            {
                throw new InvalidDataException("unexpected bTag" + bTag.ToString(CultureInfo.InvariantCulture) + ":" + m_expectedbTag.ToString(CultureInfo.InvariantCulture));
            }

            if (buffer[offset + 0x02] != (byte)~bTag)
            {
                throw new InvalidDataException("unexpected bTagInverse");
            }

            // A transfer shorter than a multiple of 512 bytes ends the USB transfer; with the EOM
            // bit set it ends the stream.
            Boolean isAShortPacket = count % m_maximumPacketSize != 0x00;

            // check if "transfer complete" and "EOM"
            var bmTransferAttributes = buffer[offset + 0x08];
            // The end packet is not written to the stream and does not advance the tag.
            if (isAShortPacket && (bmTransferAttributes & 0x01) != 0x00)
            {
                throw new EndOfStreamException();
            }

            UpdatebTag();


            // Reads a 16-bit value at offset 10 and skips that many bytes past the 12-byte header
            // before writing the rest.
            var transferSize = m_endianMarshaler.ToUInt16(buffer, offset + 10);
            var transferStart = 0x0C + transferSize;
            // Length written is what remains after the skipped prefix, for example count 512 and
            // value 4 gives 512 - 16 = 496 bytes.
            var transferEnd = count - transferStart;

            Stream.Write(buffer, offset + transferStart, transferEnd);   

        }
        
        public void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
        }

        protected virtual void Dispose(bool disposing)
        {
            if (disposed)
            {
                return;
            }

            disposed = true;

            if (disposing)
            {
                if (m_endpointReader != null)
                {
                    m_endpointReader.Dispose();
                    m_endpointReader = null;
                }

                var id = m_device as IDisposable;
                if (id != null)
                {
                    id.Dispose();
                }
                m_device = null;
            }
        }

        /// <summary>
        /// The finalizer releases nothing managed; the reader and control pipe are released only
        /// through Dispose.
        /// </summary>
        ~UsbTmcStreamInterface()
        {
           Dispose( false );
        }
    }
}
