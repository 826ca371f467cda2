namespace Meltazo.Net.Bluetooth
{
	using System;
	using System.ComponentModel;
	using System.Runtime.InteropServices;
	using System.Runtime.ExceptionServices;
	
	#pragma warning disable SA1503, SA1101


	/// <summary>Provides the ability to register and handle authentication requests.</summary>
	public partial class BluetoothAuthenticator : IDisposable
	{
		private BluetoothAddress m_address;
		private BluetoothAuthenticationCallback m_callback;
		private unsafe void* m_hRegistrationHandle;
		private GCHandle m_gchAuthenticationCallback;

		/// <summary>Initializes a new instance of the <see cref="BluetoothAuthenticator" /> class.</summary>
		/// <param name="address">A <see cref="BluetoothAddress" /> containing the address of the device to respond to.</param>
		/// <param name="callback">A <see cref="BluetoothAuthenticationCallback" /> to invoke when an authentication request is made.</param>
		/// <exception cref="ArgumentNullException">The <paramref name="callback" /> parameter is a null reference (Nothing in Visual Basic).</exception>
		public unsafe BluetoothAuthenticator(BluetoothAddress address, BluetoothAuthenticationCallback callback)
		{
			// -1 marks "not registered". It is set before the argument check so that the finalizer
			// of an instance whose constructor threw finds nothing to unregister.
			m_hRegistrationHandle = (void*) - 1;
			if (callback == null)
			{
				throw new ArgumentNullException("callback");
			}
			this.m_address = address;
			this.m_callback = callback;
		}

		~BluetoothAuthenticator()
		{
			this.Dispose(false);
		}

		/// <summary>Releases unmanaged resources used by <see cref="BluetoothAuthenticator" /> and optionally releases managed resources.</summary>
		/// <param name="disposing">true to release both managed and unmanaged resources; false to release only unmanaged resources.</param>
		[HandleProcessCorruptedStateExceptions]
		protected virtual void Dispose([MarshalAs(UnmanagedType.U1)] bool disposing)
		{
			if (disposing)
			{
				Unregister();
			}
			else
			{
				Unregister();
			}
		}

		/// <summary>Releases all resources used by <see cref="BluetoothAuthenticator" />.</summary>
		public void Dispose()
		{
			this.Dispose(true);

			GC.SuppressFinalize(this);
		}

		/// <summary>Unregisters the <see cref="BluetoothAuthenticationCallback" />.</summary>
		/// <exception cref="ComponentModel.Win32Exception">An error occurred while unregistering the authentication callback.</exception>
		public unsafe void Unregister()
		{
			void* hRegistrationHandle = this.m_hRegistrationHandle;
			// Only an open registration is released, so repeated calls and the finalizer do
			// nothing after the first success.
			if (hRegistrationHandle != (void*) - 1)
			{
				if (Win32Native.BluetoothUnregisterAuthentication(hRegistrationHandle) == 0)
				{
					// On failure the handle is kept, so a later call can try again.
					throw new Win32Exception((int)Win32Native.GetLastError());
				}
				// Freed only after the native registration is gone, because until then native code
				// can still call back through it.
				m_gchAuthenticationCallback.Free();
				this.m_hRegistrationHandle = (void*) - 1;
			}
		}
	}
}
