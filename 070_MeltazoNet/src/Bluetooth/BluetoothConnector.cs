using System;
using System.IO;
using System.Net;
using System.Net.Sockets;
using System.Runtime.InteropServices;
#pragma warning disable SA1503, SA1101


namespace Meltazo.Net.Bluetooth
{
    /// <summary>Connector class for connecting to a Bluetooth service.</summary>
	public class BluetoothConnector : Connector, IDisposable
	{
		private bool m_authenticate;
		private string m_pin;
		private BluetoothAuthenticator m_authenticator;

		/// <summary>Initializes a new instance of the <see cref="BluetoothConnector" /> class to the specifiec remote endpoint.</summary>
		/// <param name="ep">A <see cref="BluetoothEndPoint" /> that represents the remote device.</param>
		/// <exception cref="ArgumentNullException">The <paramref name="ep" /> parameter is a null reference (Nothing in Visual Basic).</exception>
		public BluetoothConnector(BluetoothEndPoint ep) : base(ep)
		{
			if (ep == null)
			{
				throw new ArgumentNullException("ep");
			}
			// Each constructor binds the authenticator to the endpoint's address and to
			// AuthenticateDevice. Nothing is registered until a connect runs with Authenticate
			// set.
			BluetoothAuthenticationCallback callback = new BluetoothAuthenticationCallback(this.AuthenticateDevice);
			BluetoothAddress address = ep.Address;
			this.m_authenticator = new BluetoothAuthenticator(address, callback);
		}

		/// <summary>Initializes a new instance of the <see cref="BluetoothConnector" /> class to the specifiec remote endpoint.</summary>
		/// <param name="ep">An <see cref="EndPoint" /> that represents the remote device.</param>
		/// <exception cref="ArgumentNullException">The <paramref name="ep" /> parameter is a null reference (Nothing in Visual Basic).</exception>
		public BluetoothConnector(EndPoint ep) : base(ep)
		{
			if (ep == null)
			{
				throw new ArgumentNullException("ep");
			}
			// Only a BluetoothEndPoint is accepted, because AuthenticateDevice and the
			// BluetoothEndPoint property read the endpoint as one.
			BluetoothEndPoint endPoint = ep as BluetoothEndPoint;
			if (endPoint == null)
			{
				throw new ArgumentException("Unable to cast argument to expected type.", "ep");
			}
			BluetoothAuthenticationCallback callback = new BluetoothAuthenticationCallback(this.AuthenticateDevice);
			BluetoothAddress address = endPoint.Address;
			this.m_authenticator = new BluetoothAuthenticator(address, callback);
		}

		/// <summary>Initializes a new instance of the <see cref="BluetoothConnector" /> class using the specified Bluetooth address and port number.</summary>
		/// <param name="address">The <see cref="BluetoothAddress" /> to connect to.</param>
		/// <param name="port">The port number to connect to.</param>
		public BluetoothConnector(BluetoothAddress address, int port) : base(new BluetoothEndPoint(address, port))
		{
			BluetoothAuthenticationCallback callback = new BluetoothAuthenticationCallback(this.AuthenticateDevice);
			this.m_authenticator = new BluetoothAuthenticator(address, callback);
		}

		/// <summary>Releases the resources used by <see cref="BluetoothConnector" />.</summary>
		/// <param name="disposing">true to release both managed and unmanaged resources; false to release only unmanaged resources.</param>
		protected virtual void Dispose([MarshalAs(UnmanagedType.U1)] bool disposing)
		{
			// Only the managed path disposes the authenticator. On the finalizer path the
			// authenticator's own finalizer unregisters it.
			if (disposing)
			{
				((IDisposable)this.m_authenticator).Dispose();
			}
		}

		/// <summary>Releases all resources used by <see cref="BluetoothConnector" />.</summary>
		public void Dispose()
		{
			this.Dispose(true);
			GC.SuppressFinalize(this);
		}

		private static void Connected(IAsyncResult result)
		{
			WrappedAsyncResult wrappedResult = result.AsyncState as WrappedAsyncResult;
			if (wrappedResult != null && wrappedResult.UserCallback != null)
			{
				wrappedResult.EnsureInitialized(result);
				wrappedResult.UserCallback(wrappedResult);
			}
		}

		/// <summary>
		/// Answers pairing requests only for the target device: the PIN goes to its address and
		/// null to any other. m_pin is read at request time, so a Pin changed later applies to
		/// later requests, and an unset Pin answers null.
		/// </summary>
		private string AuthenticateDevice(BluetoothAddress address)
		{
			BluetoothAddress endAddress = (this.EndPoint as BluetoothEndPoint).Address;
			if (address == endAddress)
			{
				return this.m_pin;
			}
			return null;
		}

		/// <summary>Gets the endpoint to connect to.</summary>
		/// <returns>Returns a <see cref="BluetoothEndPoint" /> containing the endpoint to which the connector is connected, or the endpoint which the connector should connect to.</returns>
		public BluetoothEndPoint BluetoothEndPoint
		{
			get
			{
				return this.EndPoint as BluetoothEndPoint;
			}
		}

		/// <summary>Gets or sets a value indicating whether to enable authentication.</summary>
		/// <returns>Returns a <see cref="bool" /> value indicating whether to enable authentication.</returns>
		/// <remarks><para>Enabling authentication registers a <see cref="BluetoothAuthenticator" /> to allow authentication of the device being connected to by satsifying authentication requests by matching the connectino address with the <see ref="BluetoothEndPoint.Address" /> and returning the <see cref="Pin" />.</para></remarks>
		public bool Authenticate
		{
			[return: MarshalAs(UnmanagedType.U1)]
			get
			{
				return this.m_authenticate;
			}
			[param: MarshalAs(UnmanagedType.U1)]
			set
			{
				this.m_authenticate = value;
				// Turning authentication off unregisters at once. Turning it on takes effect only
				// at the next Connect or BeginConnect.
				if (!value)
				{
					this.m_authenticator.Unregister();
				}
			}
		}

		/// <summary>Gets or sets the PIN code to send when authentication is enabled and an authentication request is being handled for the target device.</summary>
		/// <returns>Returns a <see cref="string" /> of the PIN code to send when authentication is enabled and an authentication request is being handled for the target device.</returns>
		public string Pin
		{
			get
			{
				return this.m_pin;
			}
			set
			{
				this.m_pin = value;
			}
		}

		/// <summary>Gets the network stream to use to transfer data over.</summary>
		/// <returns>Returns a <see cref="NetworkStream" /> that represents the connection.</returns>
		/// <exception cref="NetworkException">An error occurred while connecting to the network.</exception>
		/// <exception cref="SocketException">An error occurred while connecting to the network.</exception>
		public override Stream Connect()
		{
			// Checked first so that a missing radio gives a NetworkException rather than a socket
			// error.
			if (!BluetoothDiscovery.IsRadioPresent())
			{
				throw new NetworkException("No Bluetooth Radio present");
			}
			Socket socket = BluetoothSocket.Create();
			if (this.m_authenticate)
			{
				// Registered before connecting because pairing requests arrive while the
				// connection is being set up.
				this.m_authenticator.Register();
			}
			socket.Connect(this.EndPoint);
			return new NetworkStream(socket, true);
		}

		/// <summary>Attempts to asynchronously connect the stream to a network.</summary>
		/// <param name="callback">The callback which is invoked when the connection is established.</param>
		/// <param name="state">A user-defined object that qualifies or contains information about an asynchronous operation.</param>
		/// <returns>Returns an <see cref="IAsyncResult" /> object that represents an asynchronous operation.</returns>
		/// <exception cref="NetworkException">An error occurred while connecting to the network.</exception>
		/// <exception cref="SocketException">An error occurred while connecting to the network.</exception>
		public override IAsyncResult BeginConnect(AsyncCallback callback, object state)
		{
			if (!BluetoothDiscovery.IsRadioPresent())
			{
				throw new NetworkException("No Bluetooth Radio present");
			}
			Socket socket = BluetoothSocket.Create();
			WrappedAsyncResult result = new WrappedAsyncResult(socket, callback, state);
			if (this.m_authenticate)
			{
				// Registered before BeginConnect so that requests raised during the background
				// connect are answered.
				this.m_authenticator.Register();
			}
			// Completion goes through Connected, which hands the inner result to the wrapper
			// before the user callback runs.
			IAsyncResult internalResult = socket.BeginConnect(this.EndPoint, new AsyncCallback(BluetoothConnector.Connected), result);
			result.EnsureInitialized(internalResult);
			return result;
		}

		/// <summary>Finalizes an asynchronous connection and returns the stream over the socket.</summary>
		/// <exception cref="ArgumentException">The <paramref name="result" /> parameter was not returned by a call to the <see cref="BeginConnect" /> method.</exception>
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
			Socket socket = wrappedResult.LocalState as Socket;
			if (socket == null)
			{
				throw new InvalidOperationException();
			}
			socket.EndConnect(wrappedResult.InternalAsyncResult);
			return new NetworkStream(socket, true);
		}
	}
}
