using System;
using System.IO;
using System.Net;
using System.Net.Sockets;
#pragma warning disable SA1503, SA1101


namespace Meltazo.Net
{
    /// <summary>Connector class for connecting to a TCP (Transmission Control Protocol) service.</summary>
    public class TcpConnector : Connector
    {
        /// <summary>Initializes a new instance of the <see cref="TcpConnector" /> class to the specified remote endpoint.</summary>
        /// <param name="ep">An <see cref="IPEndPoint" /> that represents the remote device.</param>
        /// <exception cref="ArgumentNullException">The <paramref name="ep" /> parameter is a null reference (Nothing in Visual Basic).</exception>
        public TcpConnector(IPEndPoint ep)
            : base(ep)
        {
            if (ep == null)
            {
                throw new ArgumentNullException("ep");
            }
        }

        /// <summary>Initializes a new instance of the <see cref="TcpConnector" /> class using the specified IP address and port number.</summary>
        /// <param name="address">The <see cref="IPAddress" /> to connect to.</param>
        /// <param name="port">The port number to connect to.</param>
        public TcpConnector(IPAddress address, int port)
            : this(new IPEndPoint(address, port))
        {
        }

        /// <summary>
        /// Completion callback for socket.BeginConnect. AsyncState is the wrapper made in
        /// BeginConnect. Without a user callback nothing runs here, and EndConnect relies on the
        /// inner result stored by BeginConnect.
        /// </summary>
        private static void Connected(IAsyncResult result)
        {
            WrappedAsyncResult wrappedResult = result.AsyncState as WrappedAsyncResult;
            if (wrappedResult != null && wrappedResult.UserCallback != null)
            {
                // A connect that completes synchronously runs this callback before BeginConnect
                // has stored the inner result, so the wrapper gets it here before the user
                // callback can call EndConnect.
                wrappedResult.EnsureInitialized(result);
                wrappedResult.UserCallback(wrappedResult);
            }
        }

        /// <summary>Gets the network stream to use to transfer data over.</summary>
        /// <returns>Returns a <see cref="NetworkStream" /> that represents the connection.</returns>
        /// <exception cref="SocketException">An error occurred while connecting to the network.</exception>
        public override Stream Connect()
        {
            Socket socket = new Socket(this.EndPoint.AddressFamily, SocketType.Stream, ProtocolType.Tcp);
            socket.Blocking = true;
            socket.UseOnlyOverlappedIO = true;
            socket.Connect(this.EndPoint);
            // The stream owns the socket, so closing the stream also closes the socket.
            return new NetworkStream(socket, true);
        }

        /// <summary>Attempts to asynchronously connect the stream to a network.</summary>
        /// <param name="callback">The callback which is invoked when the connection is established.</param>
        /// <param name="state">A user-defined object that qualifies or contains information about an asynchronous operation.</param>
        /// <returns>Returns an <see cref="IAsyncResult" /> object that represents an asynchronous operation.</returns>
        /// <exception cref="SocketException">An error occurred while connecting to the network.</exception>
        public override IAsyncResult BeginConnect(AsyncCallback callback, object state)
        {
            Socket socket = new Socket(this.EndPoint.AddressFamily, SocketType.Stream, ProtocolType.Tcp);
            WrappedAsyncResult result = new WrappedAsyncResult(socket, callback, state);
            IAsyncResult internalResult = socket.BeginConnect(this.EndPoint, TcpConnector.Connected, result);
            result.EnsureInitialized(internalResult);
			// Callers must handle a null return, which is given when the wrapper ends up without
			// an inner result.
			if (result.InternalAsyncResult == null)
			{
				return null;
			}
			return result;
        }

        /// <summary>Finalizes an asynchronous connection.</summary>
        /// <param name="result">A <see cref="IAsyncResult" /> returned when the asynchronous operation was started.</param>
        /// <returns>Returns a <see cref="NetworkStream" /> that represents the connection.</returns>
        /// <exception cref="ArgumentNullException">The <paramref name="result" /> parameter is a null reference (Nothing in Visual Basic).</exception>
        /// <exception cref="ArgumentException">The <paramref name="result" /> parameter was not returned by a call to the <see cref="BeginConnect" /> method.</exception>
        /// <exception cref="SocketException">An error occurred while connecting to the network.</exception>
        public override Stream EndConnect(IAsyncResult result)
        {
            if (result == null)
            {
                throw new ArgumentNullException("result");
            }

            WrappedAsyncResult wrappedResult = result as WrappedAsyncResult;
            if (wrappedResult == null)
            {
                throw new ArgumentException("Unable to cast argument to expected type.", "result");
            }

            // BeginConnect stores its socket as the local state; a wrapper holding no socket is
            // rejected.
            Socket socket = wrappedResult.LocalState as Socket;
            if (socket == null)
            {
                throw new InvalidOperationException();
            }

            // Connection failures surface here as SocketException. On success the returned stream
            // owns the socket.
            socket.EndConnect(wrappedResult.InternalAsyncResult);
            return new NetworkStream(socket, true);
        }
    }
}
