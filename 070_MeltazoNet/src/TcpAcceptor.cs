using System;
using System.IO;
using System.Net;
using System.Net.Sockets;
using System.Runtime.InteropServices;

namespace Meltazo.Net
{
	/// <summary>
	/// This class provides an incoming TCP network connection service.
	/// </summary>
	public class TcpAcceptor : Acceptor, IDisposable
	{
		private bool m_active;
		/// <summary>
		/// Set to null only briefly inside Stop, and recreated right after, so a stopped acceptor
		/// can be started again.
		/// </summary>
		private Socket m_serverSocket;


		/// <summary>
		/// Initalises a new instance of the <see cref="TcpAcceptor"/> class given a valid endpoint.
		/// </summary>
		/// <param name="ep">Local endpoint on which to accept connections.</param>
		public TcpAcceptor(IPEndPoint ep) : base(ep)
		{
			CreateServerSocket();
		}

		/// <summary>
		/// Initalises a new instance of the <see cref="TcpAcceptor"/> class given a valid
		/// address and port.
		/// </summary>
		/// <param name="address">Local address to bind.</param>
		/// <param name="port">Local port to listen on.</param>
		public TcpAcceptor(IPAddress address, int port)
			: base(new IPEndPoint(address, port))
		{
			// Create the internal socket
			CreateServerSocket();
		}


		// Private methods //


		private void DisposeInternal()
		{
			IDisposable disposable = m_serverSocket;

			if (disposable != null)
				disposable.Dispose();
		}


		private void CreateServerSocket()
		{
			// Uses the end point's address family, so IPv4 and IPv6 end points both work.
			m_serverSocket = new Socket(this.LocalEndPoint.AddressFamily, SocketType.Stream, ProtocolType.Tcp);
			m_serverSocket.Blocking = true;
			m_serverSocket.UseOnlyOverlappedIO = true;
		}


		// Static methods

		private static void Accepted(IAsyncResult result)
		{
			// The callback can run before BeginAccept has stored the inner result, so
			// EnsureInitialized is called here as well and accepts the same value.
			WrappedAsyncResult wrappedResult = result.AsyncState as WrappedAsyncResult;


			// Only execute if the user provided a callback
			if (!ReferenceEquals(wrappedResult, null) && wrappedResult.UserCallback != null)
			{
				// Use this so we can be sure that the internal result gets set to the internal async result
				wrappedResult.EnsureInitialized(result);


				wrappedResult.UserCallback(wrappedResult);
			}
		}


		// Public methods

		/// <summary>
		/// Gets a value indicating whether this instance is active.
		/// </summary>
		/// <value></value>
		public override bool Active
		{
			[return: MarshalAs(UnmanagedType.U1)]
			get
			{

				return m_active;
			}
		}


		/// <summary>
		/// Starts listening for incoming connections.
		/// </summary>
		public override void Start()
		{
			// int.MaxValue asks for the largest backlog; the socket layer caps it to the system
			// limit.
			Start(int.MaxValue);
		}


		/// <summary>
		/// Starts listening for incoming connections with the given backlog.
		/// </summary>
		/// <param name="backlog">Pending connections queue.</param>
		public virtual void Start(int backlog)
		{
			// if socket is null, throw InvalidOperationException! Internal socket may have been
			// disposed, in which case we should warn of invalid usage
			if (m_serverSocket == null)
				throw new InvalidOperationException("Socket handle is invalid.");


			// Binding happens on every Start; it works after Stop because Stop creates a fresh
			// socket.
			m_serverSocket.Bind(this.LocalEndPoint);
			m_serverSocket.Listen(backlog);


			// Set flag to true
			m_active = true;
		}


		/// <summary>
		/// Stops listening for incoming connections.
		/// </summary>
		public override void Stop()
		{
			// Close server socket if possible
			Socket socket = m_serverSocket;


			// Reset socket
			if (socket != null)
			{
				// Closing the socket ends any pending accept, which then completes with an
				// exception in EndAccept.
				socket.Close();
				m_serverSocket = null;
			}


			// Set flag to false
			m_active = false;


			// Recreate the server socket
			CreateServerSocket();
		}


		/// <summary>
		/// Blocks until a connection is available and then accepts it giving back a BufferedStream.
		/// <remarks>The calling thread will block indefinitely.</remarks>
		/// </summary>
		/// <returns></returns>
		public override Stream Accept()
		{
			// Ensure socket is ready
			if (!m_active)
				throw new InvalidOperationException("Instance is inactive.");


			// Accept connection
			Socket remoteSocket = m_serverSocket.Accept();


			// The NetworkStream owns the accepted socket and closes it when disposed.
			return new NetworkStream(remoteSocket, true);
		}


		/// <summary>
		/// Begins an asynchronous operation to accept an incoming connection attempt.
		/// </summary>
		/// <param name="callback">An <seealso cref="AsyncCallback"/> delegate that references
		/// the method to invoke when the operation is complete.</param>
		/// <param name="state">A user-defined object containing information about the accept operation.</param>
		/// <returns></returns>
		public override IAsyncResult BeginAccept(AsyncCallback callback, object state)
		{
			// Create a wrapper around the provided callback and state so we can inject our
			// own callback which will be executed instead, assuming the user managed to
			// succesfully wait for the end of the async operation

			// Create the internal async result, encapsulating the socket as we need access to it
			// but the user only wants the wrapped result
			var internalAr = new WrappedAsyncResult(m_serverSocket, callback, state);

			// Create the user-facing result, where the completion callback is injected, internally
			var userAr = m_serverSocket.BeginAccept(Accepted, internalAr);


			// Use this so we can be sure that the internal result gets set to the internal async result
			internalAr.EnsureInitialized(userAr);


			// Return the wrapper's result
			return internalAr;
		}


		/// <summary>
		/// Asynchronously accepts an incoming connection attempt that was started by <see cref="BeginAccept"/>, and returns a <see cref="BufferedStream"/>.
		/// </summary>
		/// <param name="result">An IAsyncResult that stores state information and any user defined data for this asynchronous operation.</param>
		/// <returns></returns>
		public override System.IO.Stream EndAccept(System.IAsyncResult result)
		{
			if (result == null)
				throw new ArgumentNullException("result");


			// Convert the API from the WrappedAsyncResult to the intended type
			WrappedAsyncResult asyncResult;
			if ((asyncResult = result as WrappedAsyncResult) == null)
				throw new ArgumentException("Unable to cast argument to expected type.", "result");


			// Convert local state to socket type
			System.Net.Sockets.Socket localSocket = asyncResult.LocalState as System.Net.Sockets.Socket;


			// This cast should have worked, if it did not there is a serious bug somewhere
			if (localSocket == null)
				throw new InvalidOperationException();


			// Complete the underlying async accept operation
			Socket remoteSocket = localSocket.EndAccept(asyncResult.InternalAsyncResult);


			// The returned stream owns the accepted socket.
			return new NetworkStream(remoteSocket, true);
		}


		/// <summary>
		/// Releases unmanaged and - optionally - managed resources
		/// </summary>
		/// <param name="disposing"><c>true</c> to release both managed and unmanaged resources; <c>false</c> to release only unmanaged resources.</param>
		/// <filterpriority>2</filterpriority>
		protected virtual void Dispose([MarshalAs(UnmanagedType.U1)] bool disposing)
		{
			// Only the current server socket is disposed; streams already accepted stay open.
			if (disposing)
			{
				// free managed resources
				DisposeInternal();
			}
		}


		#region IDisposable Members

		public void Dispose()
		{
			Dispose(true);
			GC.SuppressFinalize(this);
		}

		#endregion
	}
}
