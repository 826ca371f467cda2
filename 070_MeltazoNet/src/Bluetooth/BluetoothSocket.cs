/*
 * Builds stream sockets in the Bluetooth address family, always setting up the shared Bluetooth
 * library before any socket is constructed.
 */
using System.Net.Sockets;

#pragma warning disable SA1101


namespace Meltazo.Net.Bluetooth
{
    internal class BluetoothSocket : Socket
    {
        /// <summary>
        /// Private, so every instance comes through Create and its library setup.
        /// </summary>
        private BluetoothSocket() : base(BluetoothAddress.AddressFamily, SocketType.Stream, ProtocolType.Ggp)
        {
        }

        public static Socket Create()
        {
            // Must precede construction; later calls reuse the already initialized shared library
            // instead of initializing again.
            BluetoothLibrary.EnsureInitialized();
            return new BluetoothSocket();
        }
    }
}
