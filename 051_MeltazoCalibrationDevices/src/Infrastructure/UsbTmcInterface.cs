/*
 * Frames USBTMC bulk messages for a device on fixed endpoint 1 and exchanges them over an out pipe
 * and an in pipe. Initialize must run first, because it creates, binds and resets both pipes.
 * Commands write a 12-byte header plus a command code and an optional payload. Queries write a
 * header-only request naming the expected size, read that size plus 12 bytes, and strip the header
 * into the caller's buffer. All three message builders share one bTag counter: each stamps it and
 * its inverse into the header, then advances it.
 */
using System;
using System.Linq;
using System.Text;
using System.Threading.Tasks;
using Meltazo.IO.Usb;


namespace Meltazo.Calibration.Devices.Infrastructure 
{
    /// <summary>
    /// Constructs the message packages used by the USBTMC class used in the
    /// laser ahead 
    /// </summary>
    public class UsbTmcInterface : IDisposable
    {
        /// <summary>
        /// Both pipe fields are null until Initialize sets them and null again after Dispose; every
        /// command and query uses them without a null check.
        /// </summary>
        private IReadPipe m_bulkIn; // Gets provided by the Service()
        private IWritePipe m_bulkOut; // Gets provided by the Service()

        // The LaserAhead device has fixed endpoint addresses.
        const int EP1In = 129;
        /// <summary>
        /// 129 is 0x80 | 1, which is endpoint 1 with the USB IN direction bit set; EP1Out is the
        /// same endpoint number without the bit.
        /// </summary>
        const int EP1Out = 1;

        /// <summary>
        /// Header offsets used below are MsgID at 0, bTag at 1, its inverse at 2, transfer size
        /// from 4 and attributes at 8; the message body starts at 12.
        /// </summary>
        private const int UsbTmcHeaderSize = 12;
                        
        private Meltazo.IO.IEndianMarshaler m_endianMarshaler;
        /// <summary>
        /// Advances after every message and wraps from 255 back to 1, so a tag of 0 is never sent.
        /// </summary>
        private byte m_bTag = 1;

        public UsbTmcInterface(IO.IEndianMarshaler endianMarshaler)
        {
            Guard.ArgumentNotNull(endianMarshaler, "endianMarshaler");
            m_endianMarshaler = endianMarshaler;
        }

        #region Public Methods

        /// <summary>
        /// A null factory or a null or empty path throws before any pipe is opened. The in pipe is
        /// set up fully, including its hook, before the out pipe is created.
        /// </summary>
        public void Initialize(BasePipeFactory factory, string path)
        {
            if (factory == null)
            {
                throw new ArgumentNullException("factory");
            }

            if (string.IsNullOrEmpty(path))
            {
                throw new ArgumentNullException("path");
            }

            // first open in pipe
            m_bulkIn = factory.CreateReader(path, EP1In, 1);
            m_bulkIn.Bind();
            m_bulkIn.ResetPipe(); // clear any events from previous open
            OnInitializingInPipe(m_bulkIn);

            // now open out pipe
            m_bulkOut = factory.CreateWriter(path, EP1Out, 1);
            m_bulkOut.Bind();
            m_bulkOut.ResetPipe(); // clear any events from previous open
            OnInitializingOutPipe(m_bulkOut);
        }

        protected virtual void OnInitializingInPipe(IReadPipe pipe)
        {
            // lets derived classes customise initialisation of resources
        }

        protected virtual void OnInitializingOutPipe(IWritePipe pipe)
        {
            // lets derived classes customise initialisation of resources
        }
        #endregion

        #region Commands

        /// <summary>
        /// The halt check runs after the write, so a halted out pipe surfaces as
        /// Meltazo.IO.IOException.
        /// </summary>
        public void SendDeviceDependentCommand(uint commandCode)
        {            
            byte[] request = this.CreateCommandMessage(commandCode);
            m_bulkOut.Write(request, 0, request.Length);
            if (m_bulkOut.IsHalted())
            {
                throw new Meltazo.IO.IOException("Pipe is halted");
            }
        }

        public void SendDeviceDependentCommand(uint commandCode, byte[] payload)
        {                     
            var request = this.CreateCommandMessage(commandCode, payload);
            m_bulkOut.Write(request, 0, request.Length);
            if (m_bulkOut.IsHalted())
            {
                throw new Meltazo.IO.IOException("Pipe is halted");
            }            
        }
        #endregion

        #region Queries
        /// <summary>
        /// The reply buffer is count + 12 bytes so the device's header fits in front of the data.
        /// The continuation copies exactly count bytes from offset 12 into response and returns the
        /// received length minus 12. Example: count 8 reads up to 20 bytes, and a full 20-byte
        /// transfer returns 8.
        /// </summary>
        public Task<int> ReadDeviceDependentResponseAsync(byte[] response, int offset, int count)
        {
            Guard.BufferArgumentInvalid(response, offset, count);
            
            var request = CreateRequestDeviceInput(count);
            m_bulkOut.Write(request, 0, request.Length);

            if (m_bulkOut.IsHalted())
            {
                throw new Meltazo.IO.IOException("Pipe is halted");
            }

            // attempt to read
            var responseBuffer = new byte[count+UsbTmcHeaderSize];

            Task<int> inTask = m_bulkIn.ReadAsync(responseBuffer, 0, responseBuffer.Length);

            // lets do the copy 
            var post = inTask.ContinueWith( x =>
               {
                   // we've received raw data, now queries need to remove tmc headers
                   Buffer.BlockCopy(responseBuffer, UsbTmcHeaderSize, response, offset, count);                   
                   // If the read faulted, Result rethrows here, so the returned task faults too.
                   return x.Result-UsbTmcHeaderSize;
               } );

            return post;
        }

        public int ReadDeviceDependentResponse(byte[] response, int offset, int count)
        {
            Guard.BufferArgumentInvalid(response, offset, count);

            // A faulted read reaches the caller from Wait as an AggregateException.
            var aResult = ReadDeviceDependentResponseAsync(response, offset, count);
            
            // Waits for the reply synchronously with a one second limit. On a timeout the read
            // still queued on the in pipe is aborted, so it cannot take the next query's reply.
            if (!aResult.Wait(1000))
            {
                m_bulkIn.AbortPipe();
                throw new TimeoutException();
            }

            return aResult.Result;
        }

        #endregion

        #region Private Methods

        /// <summary>
        /// Builds a header-only request. Example: with m_bTag 5, bytes 1 and 2 become 0x05 and
        /// 0xFA, and the tag moves to 6. The expected size is written from offset 4 in the
        /// marshaler's byte order.
        /// </summary>
        private byte[] CreateRequestDeviceInput(int expectedTransferSize)
        {
            var header = new byte[UsbTmcHeaderSize];

            header[0] = UsbTmcMessageId.REQUEST_DEV_DEP_MSG_IN;
            header[1] = m_bTag;
            header[2] = (byte)~m_bTag;

            // update btag
            if (m_bTag++ == 0xFF)
            {
                m_bTag = 0x01;
            }

            var transferSize = m_endianMarshaler.GetBytes(expectedTransferSize);

            var temp = new byte[UsbTmcHeaderSize];
            Buffer.BlockCopy( header, 0, temp, 0, UsbTmcHeaderSize );
            Buffer.BlockCopy( transferSize, 0, temp, 4, transferSize.Length );
            
            return temp;            
        }

        private byte[] CreateCommandMessage(uint commandCode)
        {
            byte[] commandCodeArr = m_endianMarshaler.GetBytes(commandCode);

            var header = new byte[UsbTmcHeaderSize];
            // The size field counts only the command code bytes, not the 12-byte header.
            var payloadSize = m_endianMarshaler.GetBytes(commandCodeArr.Length);
            header[0] = UsbTmcMessageId.DEV_DEP_MSG_OUT;
            header[1] = m_bTag;
            header[2] = (byte)~m_bTag;
            header[8] = 0x01; // TermCharOn

            // update btag
            if (m_bTag++ == 0xFF)
            {
                m_bTag = 0x01;
            }

            var temp = new byte[UsbTmcHeaderSize + commandCodeArr.Length];
            Buffer.BlockCopy(header, 0, temp, 0, UsbTmcHeaderSize);
            Buffer.BlockCopy(payloadSize, 0, temp, 4, payloadSize.Length);
            Buffer.BlockCopy(commandCodeArr, 0, temp, UsbTmcHeaderSize, commandCodeArr.Length);            

            return temp;
        }

        private byte[] CreateCommandMessage(uint commandCode, byte[] payload)
        {
            byte[] commandCodeArr = m_endianMarshaler.GetBytes(commandCode);

            var header = new byte[UsbTmcHeaderSize];
            // The size field counts the command code plus the payload but not the fill bytes;
            // payload must not be null.
            var payloadSize = m_endianMarshaler.GetBytes(commandCodeArr.Length + payload.Length);

            // Transfer size.
            Buffer.BlockCopy(payloadSize, 0, header, 4, payloadSize.Length);

            // Calculate fill bytes.
            int rem = payload.Length % 4;
            // Example: a 5-byte payload leaves rem 1 and so 3 fill bytes. With a 4-byte command
            // code the buffer is 12 + 4 + 5 + 3 = 24 bytes, while the size field says 9.
            int numFillBytes = rem == 0 ? 0 : 4 - rem;

            // Merge command
            byte[] outBuffer = new byte[header.Length + commandCodeArr.Length + payload.Length + numFillBytes];

            header[0] = UsbTmcMessageId.DEV_DEP_MSG_OUT;
            header[1] = m_bTag;
            header[2] = (byte)~m_bTag;
            header[8] = 0x01; // TermCharOn

            // Update btag.
            if (m_bTag++ == 0xFF)
            {
                m_bTag = 0x01;
            }

            // Merge in header with command code.
            Buffer.BlockCopy(header, 0, outBuffer, 0, header.Length);
            Buffer.BlockCopy(commandCodeArr, 0, outBuffer, UsbTmcHeaderSize, commandCodeArr.Length);
            Buffer.BlockCopy(payload, 0, outBuffer, UsbTmcHeaderSize + commandCodeArr.Length, payload.Length);

            return outBuffer;
        }

        public void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
        }

        /// <summary>
        /// Each field is cleared before its pipe is disposed, so a second Dispose finds null and
        /// does nothing. With disposing false, nothing is released.
        /// </summary>
        protected virtual void Dispose(bool disposing)
        {
            if (disposing)
            {
                var t = m_bulkIn as IDisposable;                
                m_bulkIn = null;

                if (t != null)
                {
                    t.Dispose();
                }
                
                t = m_bulkOut as IDisposable;
                m_bulkOut = null;
                if (t != null)
                {
                    t.Dispose();
                }                                
            }
        }
        #endregion
    }    
}
