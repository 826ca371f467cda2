// Stand-in for a USBTMC laser instrument behind the USB pipes: it answers the descriptor, class
// and vendor requests, takes device-dependent commands on bulk-out, answers queries on bulk-in
// (endpoint 0x81) from its response table, and streams the data it is given on its stream
// endpoints in USBTMC transfers.
using System;
using System.Collections.Generic;
using System.Text;
using System.Threading;
using System.Threading.Tasks;
using Meltazo.IO.Usb;

namespace LaserInstruments
{
    public class UsbTmcInstrument : BasePipeFactory
    {
        private const int BulkIn = 0x81;
        private readonly Dictionary<int, Endpoint> m_endpoints = new Dictionary<int, Endpoint>();
        private uint m_lastCommand;

        public UsbTmcInstrument(ushort productId)
        {
            ProductId = productId;
            Strings = new Dictionary<int, string>();
            Responses = new Dictionary<uint, byte[]>();
            VendorInData = new Dictionary<byte, byte[]>();
            Commands = new List<KeyValuePair<uint, byte[]>>();
            Requests = new List<UsbIOClassOrVendorRequest>();
        }

        public ushort ProductId { get; set; }

        public ushort Release { get; set; }

        /// <summary>String descriptors by index (serial number 3, calibration date 4...).</summary>
        public Dictionary<int, string> Strings { get; private set; }

        /// <summary>What a query answers, by the command code sent before it.</summary>
        public Dictionary<uint, byte[]> Responses { get; private set; }

        /// <summary>What a vendor or class in-request answers, by request code.</summary>
        public Dictionary<byte, byte[]> VendorInData { get; private set; }

        /// <summary>Device-dependent commands received: code and payload.</summary>
        public List<KeyValuePair<uint, byte[]>> Commands { get; private set; }

        public List<UsbIOClassOrVendorRequest> Requests { get; private set; }

        /// <summary>Sends a zero-length packet on bulk-in when it is opened, as the XM60 does.</summary>
        public bool SyncPacketOnOpen { get; set; }

        public bool Unplugged { get; private set; }

        /// <summary>Queues data to go out on a stream endpoint in the next USBTMC transfer.</summary>
        public void Stream(int address, byte[] data)
        {
            GetEndpoint(address).SendTransfer(data);
        }

        /// <summary>Queues raw bytes (an interrupt notification) on an endpoint.</summary>
        public void Send(int address, byte[] data)
        {
            GetEndpoint(address).Send(data);
        }

        /// <summary>The cable is pulled: every pending and later transfer fails.</summary>
        public void Unplug()
        {
            Unplugged = true;
            lock (m_endpoints)
                foreach (var endpoint in m_endpoints.Values) endpoint.Fail();
        }

        public override IControlPipe CreateControl(string path)
        {
            return new Control(this);
        }

        public override IReadPipe CreateReader(string path, int address, int bufferSize)
        {
            var endpoint = GetEndpoint(address);
            if (address == BulkIn && SyncPacketOnOpen)
                endpoint.Send(new byte[0]);
            return endpoint;
        }

        public override IWritePipe CreateWriter(string path, int address, int bufferSize)
        {
            return new BulkOut(this, address);
        }

        private Endpoint GetEndpoint(int address)
        {
            lock (m_endpoints)
            {
                Endpoint endpoint;
                if (!m_endpoints.TryGetValue(address, out endpoint))
                {
                    endpoint = new Endpoint(this, address);
                    m_endpoints.Add(address, endpoint);
                }
                return endpoint;
            }
        }

        private void Receive(byte[] buffer, int offset, int count)
        {
            int size = BitConverter.ToInt32(buffer, offset + 4);
            if (buffer[offset] == 1)
            {
                m_lastCommand = BitConverter.ToUInt32(buffer, offset + 12);
                var payload = new byte[Math.Max(0, Math.Min(size, count - 12) - 4)];
                Buffer.BlockCopy(buffer, offset + 16, payload, 0, payload.Length);
                lock (Commands) Commands.Add(new KeyValuePair<uint, byte[]>(m_lastCommand, payload));
            }
            else if (buffer[offset] == 2)
            {
                byte[] data;
                if (!Responses.TryGetValue(m_lastCommand, out data)) data = new byte[0];
                // The reply header leaves the attribute byte at offset 8 at zero, adds no padding
                // and returns the whole answer whatever size the request asked for; under USBTMC
                // the device sets the end-of-message bit in that byte, pads each transfer to a
                // multiple of four bytes and sends no more than the requested size.
                var message = new byte[12 + data.Length];
                message[0] = 2;
                message[1] = buffer[offset + 1];
                message[2] = buffer[offset + 2];
                Buffer.BlockCopy(BitConverter.GetBytes(data.Length), 0, message, 4, 4);
                Buffer.BlockCopy(data, 0, message, 12, data.Length);
                GetEndpoint(BulkIn).Send(message);
            }
        }

        private int Descriptor(UsbIODescriptorRequest request, byte[] descriptor)
        {
            byte[] d;
            if (request.DescriptorType == 1)
            {
                // The vendor ID at bytes 8 and 9, the USB release at bytes 2 and 3 and the
                // endpoint-zero packet size at byte 7 stay 0; a real device descriptor carries its
                // vendor ID and a packet size of 8, 16, 32 or 64.
                d = new byte[18];
                d[0] = 18;
                d[1] = 1;
                Buffer.BlockCopy(BitConverter.GetBytes(ProductId), 0, d, 10, 2);
                Buffer.BlockCopy(BitConverter.GetBytes(Release), 0, d, 12, 2);
                d[14] = 1;
                d[15] = 2;
                d[16] = 3;
                d[17] = 1;
            }
            else if (request.DescriptorIndex == 0)
            {
                // Any descriptor type other than 1, a configuration descriptor (type 2) included,
                // is answered as a string descriptor, here the language list for index 0; a real
                // device answers type 2 with its configuration descriptor.
                d = new byte[] { 4, 3, 0x09, 0x04 };
            }
            else
            {
                string text;
                Strings.TryGetValue(request.DescriptorIndex, out text);
                var chars = Encoding.Unicode.GetBytes(text ?? string.Empty);
                d = new byte[2 + chars.Length];
                d[0] = (byte)d.Length;
                d[1] = 3;
                Buffer.BlockCopy(chars, 0, d, 2, chars.Length);
            }
            int length = Math.Min(d.Length, descriptor.Length);
            Buffer.BlockCopy(d, 0, descriptor, 0, length);
            return length;
        }

        private class Control : IControlPipe
        {
            private readonly UsbTmcInstrument m_device;
            private int m_configuration;

            public Control(UsbTmcInstrument device)
            {
                m_device = device;
            }

            public void AcquireDevice()
            {
                if (m_device.Unplugged) throw new System.IO.IOException("device removed");
            }

            public void ReleaseDevice() { }

            public void CyclePort() { }

            public int GetStatus(UsbIORequestRecipient recipient, int index) { return 0; }

            public int GetDescriptor(UsbIODescriptorRequest request, byte[] descriptor)
            {
                return m_device.Descriptor(request, descriptor);
            }

            public UsbIOConfigurationInfo GetConfigurationInfo() { return new UsbIOConfigurationInfo(); }

            public int GetConfiguration() { return m_configuration; }

            public void SetConfiguration(UsbIOConfigurationRequest request) { m_configuration = 1; }

            public void UnconfigureDevice() { m_configuration = 0; }

            public void ResetDevice() { }

            public int ClassOrVendorInRequest(UsbIOClassOrVendorRequest request, byte[] buffer)
            {
                lock (m_device.Requests) m_device.Requests.Add(request);
                // Every class in-request, GET_CAPABILITIES included, is answered with at most two
                // bytes and leaves the second byte as it was; USBTMC returns the bTag there for
                // the abort requests, eight bytes for the abort status checks and 24 bytes for the
                // capabilities.
                if (request.Type == UsbIORequestType.Class)
                {
                    buffer[0] = 1; // STATUS_SUCCESS for the abort requests
                    return Math.Min(2, buffer.Length);
                }
                byte[] data;
                if (!m_device.VendorInData.TryGetValue(request.Request, out data)) return 0;
                int length = Math.Min(data.Length, buffer.Length);
                Buffer.BlockCopy(data, 0, buffer, 0, length);
                return length;
            }

            public int ClassOrVendorOutRequest(UsbIOClassOrVendorRequest request, byte[] buffer)
            {
                lock (m_device.Requests) m_device.Requests.Add(request);
                if (request.Request == 128) m_device.GetEndpoint(request.Index).Restart(); // DEV_DEP_STREAM_IN
                return buffer == null ? 0 : buffer.Length;
            }
        }

        private class BulkOut : IWritePipe
        {
            private readonly UsbTmcInstrument m_device;

            public BulkOut(UsbTmcInstrument device, int address)
            {
                m_device = device;
                EndpointAddress = address;
            }

            public int EndpointAddress { get; private set; }

            public void Bind() { }

            public void Unbind() { }

            public void ResetPipe() { }

            public void AbortPipe() { }

            public bool IsHalted() { return false; }

            public void ClearHalt() { }

            public void Write(byte[] buffer, int offset, int count)
            {
                if (m_device.Unplugged) throw new System.IO.IOException("device removed");
                m_device.Receive(buffer, offset, count);
            }

            public Task WriteAsync(byte[] buffer, int offset, int count, CancellationToken cancellationToken)
            {
                Write(buffer, offset, count);
                return Task.FromResult(0);
            }

            public Task WriteAsync(byte[] buffer, int offset, int count)
            {
                return WriteAsync(buffer, offset, count, CancellationToken.None);
            }
        }

        private class Endpoint : IReadPipe
        {
            private readonly UsbTmcInstrument m_device;
            private readonly Queue<KeyValuePair<byte[], bool>> m_data = new Queue<KeyValuePair<byte[], bool>>();
            private readonly Queue<Read> m_reads = new Queue<Read>();
            private byte m_bTag = 1;

            public Endpoint(UsbTmcInstrument device, int address)
            {
                m_device = device;
                EndpointAddress = address;
            }

            public int EndpointAddress { get; private set; }

            /// <summary>A stream request starts the transfer tags again at 1.</summary>
            public void Restart()
            {
                lock (m_data) m_bTag = 1;
            }

            public void SendTransfer(byte[] data)
            {
                for (int offset = 0; offset < data.Length; offset += 500)
                {
                    var chunk = new byte[Math.Min(500, data.Length - offset)];
                    Buffer.BlockCopy(data, offset, chunk, 0, chunk.Length);
                    Deliver(chunk, true);
                }
            }

            public void Send(byte[] data)
            {
                Deliver(data, false);
            }

            private void Deliver(byte[] data, bool framed)
            {
                Read read = null;
                lock (m_data)
                {
                    if (m_reads.Count > 0) read = m_reads.Dequeue();
                    else m_data.Enqueue(new KeyValuePair<byte[], bool>(data, framed));
                    if (read != null) data = Frame(data, framed);
                }
                if (read != null) read.Complete(data);
            }

            // Called under the lock, in delivery order: the USBTMC stream header with its tag.
            private byte[] Frame(byte[] data, bool framed)
            {
                if (!framed) return data;
                var transfer = new byte[12 + data.Length];
                transfer[1] = m_bTag;
                transfer[2] = (byte)~m_bTag;
                if (++m_bTag == 0) m_bTag = 1;
                Buffer.BlockCopy(data, 0, transfer, 12, data.Length);
                return transfer;
            }

            public void Fail()
            {
                foreach (var read in Take()) read.Source.TrySetException(new System.IO.IOException("device removed"));
            }

            public void Bind() { }

            public void Unbind() { }

            public void ResetPipe() { }

            public void AbortPipe()
            {
                foreach (var read in Take()) read.Source.TrySetCanceled();
            }

            private Read[] Take()
            {
                lock (m_data)
                {
                    var reads = m_reads.ToArray();
                    m_reads.Clear();
                    return reads;
                }
            }

            public Task<int> ReadAsync(byte[] buffer, int offset, int count, CancellationToken cancellationToken)
            {
                var read = new Read { Buffer = buffer, Offset = offset, Count = count, Source = new TaskCompletionSource<int>(TaskCreationOptions.RunContinuationsAsynchronously) };
                byte[] data = null;
                lock (m_data)
                {
                    if (m_device.Unplugged) read.Source.SetException(new System.IO.IOException("device removed"));
                    else if (m_data.Count > 0)
                    {
                        var next = m_data.Dequeue();
                        data = Frame(next.Key, next.Value);
                    }
                    else m_reads.Enqueue(read);
                }
                if (data != null) read.Complete(data);
                cancellationToken.Register(() => read.Source.TrySetCanceled());
                return read.Source.Task;
            }

            public Task<int> ReadAsync(byte[] buffer, int offset, int count)
            {
                return ReadAsync(buffer, offset, count, CancellationToken.None);
            }
        }

        private class Read
        {
            public byte[] Buffer;
            public int Offset;
            public int Count;
            public TaskCompletionSource<int> Source;

            public void Complete(byte[] data)
            {
                int length = Math.Min(data.Length, Count);
                System.Buffer.BlockCopy(data, 0, Buffer, Offset, length);
                Source.TrySetResult(length);
            }
        }
    }
}
