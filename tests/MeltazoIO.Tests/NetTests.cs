/*
 * Tests TCP networking over loopback. A TcpAcceptor and TcpConnector make a connection, and both
 * ends are wrapped in a NoisyStream that flips bits of written or read data at a given rate when
 * enabled. It also covers connection error paths, Bluetooth address parsing and end-point
 * serialization, and that device registration returns where the Windows device API cannot be used.
 */
using System;
using System.IO;
using System.Net;
using System.Net.Sockets;
using Meltazo.Net;
using Meltazo.Net.Bluetooth;
using Meltazo.Net.DeviceIO;
using Xunit;

namespace MeltazoIO.Tests
{
    public class NetTests
    {
        /// <summary>
        /// Binding port 0 makes the system pick a free port. The listener is stopped so the test
        /// can use that port.
        /// </summary>
        static int FreePort()
        {
            var listener = new TcpListener(IPAddress.Loopback, 0);
            listener.Start();
            int port = ((IPEndPoint)listener.LocalEndpoint).Port;
            listener.Stop();
            return port;
        }

        /// <summary>
        /// Loops because Stream.Read may return fewer bytes than asked. A zero return means the
        /// peer closed before count bytes arrived, which fails the assert.
        /// </summary>
        static byte[] ReadExactly(Stream stream, int count)
        {
            var buffer = new byte[count];
            for (int read = 0; read < count;)
            {
                int n = stream.Read(buffer, read, count - read);
                Assert.True(n > 0);
                read += n;
            }
            return buffer;
        }

        [Fact]
        public void ConnectorReachesAcceptorAndNoisyStreamFlipsBits()
        {
            int port = FreePort();
            using (var acceptor = new TcpAcceptor(IPAddress.Loopback, port))
            {
                acceptor.Start();
                // The accept is started before connecting so the client's connection has a pending
                // accept to complete.
                IAsyncResult accepting = acceptor.BeginAccept(null, null);
                var connector = new TcpConnector(IPAddress.Loopback, port);
                // A rate of 1.0 flips every bit whenever noise is on.
                using (var client = new NoisyStream(connector.EndConnect(connector.BeginConnect(null, null)), 1.0))
                using (var server = new NoisyStream(acceptor.EndAccept(accepting), 1.0))
                {
                    client.Write(new byte[] { 1, 2 }, 0, 2);
                    Assert.Equal(new byte[] { 1, 2 }, ReadExactly(server, 2));   // noise off by default

                    client.NoisyWriteEnabled = true;
                    var data = new byte[] { 0x0F, 0xA5 };
                    client.Write(data, 0, 2);
                    // Every bit is flipped: 0x0F becomes 0xF0 and 0xA5 becomes 0x5A.
                    Assert.Equal(new byte[] { 0xF0, 0x5A }, ReadExactly(server, 2));
                    Assert.Equal(new byte[] { 0x0F, 0xA5 }, data);                  // caller's buffer kept

                    server.NoisyReadEnabled = true;
                    client.NoisyWriteEnabled = false;
                    client.Write(new byte[] { 0x00 }, 0, 1);
                    var received = new byte[1];
                    // Noisy reads also apply on the BeginRead/EndRead path: 0x00 arrives as 0xFF.
                    Assert.Equal(1, server.EndRead(server.BeginRead(received, 0, 1, null, null)));
                    Assert.Equal(0xFF, received[0]);

                    client.Close();
                    // Read returns 0 once the client has closed.
                    Assert.Equal(0, server.Read(received, 0, 1));                     // dropped connection
                }
            }
        }

        [Fact]
        public void ConnectionErrorPaths()
        {
            int port = FreePort();
            var acceptor = new TcpAcceptor(IPAddress.Loopback, port);
            // Accept before Start throws InvalidOperationException.
            Assert.Throws<InvalidOperationException>(() => acceptor.Accept());
            acceptor.Dispose();

            var connector = new TcpConnector(IPAddress.Loopback, port);
            // Nothing listens on the port once the acceptor is disposed, so connecting fails.
            Assert.Throws<SocketException>(() => connector.Connect());
            // EndConnect rejects an IAsyncResult that did not come from BeginConnect.
            Assert.Throws<ArgumentException>(() => connector.EndConnect(new MemoryStream().BeginRead(new byte[1], 0, 1, null, null)));

            var wrapped = new MemoryStream();
            // A rate above 1 is rejected.
            Assert.Throws<ArgumentOutOfRangeException>(() => new NoisyStream(wrapped, 1.5));
            Assert.False(wrapped.CanRead);   // a rejected NoisyStream disposes what it wraps
        }

        [Fact]
        public void BluetoothAddressAndEndPointRoundTrip()
        {
            var address = BluetoothAddress.Parse("00:11:22:33:44:55");
            // The six groups are read most significant first.
            Assert.Equal(0x001122334455L, address.ToInt64());
            // The string form parses back the same, even with its colons removed.
            Assert.Equal(address, BluetoothAddress.Parse(address.ToString().Replace(":", "")));

            var endPoint = new BluetoothEndPoint(address, BluetoothGuids.SerialPortServiceClassGuid, 5);
            // Create(Serialize()) rebuilds an equal end point.
            Assert.Equal(endPoint, endPoint.Create(endPoint.Serialize()));

            BluetoothAddress parsed;
            // Five groups fail TryParse. A non-hex digit gives FormatException, and an empty
            // string gives ArgumentException.
            Assert.False(BluetoothAddress.TryParse("00:11:22:33:44", out parsed));
            Assert.Throws<FormatException>(() => BluetoothAddress.Parse("00:11:22:33:44:5G"));
            Assert.Throws<ArgumentException>(() => BluetoothAddress.Parse(""));
        }

        [Fact]
        public void DeviceRegistrationReturnsWithoutTheWindowsDeviceApi()
        {
            // The notification window's thread must release Instance also where it can't be made.
            using (var enumerator = new BaseDevicePathEnumerator())
            {
                // Record.Exception swallows whatever RegisterDevice throws; the test only checks
                // that it returns within ten seconds.
                var register = System.Threading.Tasks.Task.Run(() => Record.Exception(() => enumerator.RegisterDevice(Guid.NewGuid())));
                Assert.True(register.Wait(10000));
            }
        }
    }
}
