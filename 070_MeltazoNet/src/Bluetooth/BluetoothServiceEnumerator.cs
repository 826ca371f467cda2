namespace Meltazo.Net.Bluetooth
{
	using System;
	using System.Collections.Generic;
	using System.Collections;
	using System.Runtime.CompilerServices;
	using System.Runtime.InteropServices;
	using System.Net.Sockets;
	using System.Runtime.ExceptionServices;
	
	#pragma warning disable SA1503, SA1101


	/// <summary>A class to enumerate through the handles to a Bluetooth device which supports a particular service.</summary>
	internal sealed partial class BluetoothServiceEnumerator : IEnumerator<BluetoothDeviceInfo>
	{
		/// <summary>
		/// -1 marks "no open lookup". m_lpServiceClassId points to native memory owned by this
		/// enumerator and released with free when it is disposed.
		/// </summary>
		private unsafe void* m_hLookup;
		private unsafe _GUID* m_lpServiceClassId;
		private BluetoothAddress m_address;
		private BluetoothDeviceInfo m_current;
		private bool m_isDisposed;

		~BluetoothServiceEnumerator()
		{
			this.Dispose(false);
		}

		/// <summary>Releases the unmanaged resources used by the Meltazo.Net.Bluetooth.BluetoothServiceEnumerator and optionally releases the managed resources.</summary>
		/// <param name="disposing">true to release both managed and unmanaged resources; false to release only unmanaged resources.</param>
		[HandleProcessCorruptedStateExceptions]
		protected void Dispose([MarshalAs(UnmanagedType.U1)] bool disposing)
		{
			// Both paths release native state, the lookup handle and the GUID buffer, so the
			// finalizer does the same work as Dispose.
			if (disposing)
			{
				this.InternalDispose();
			}
			else
			{
				this.InternalDispose();
			}
		}

		/// <summary>internal dispose.</summary>
		private unsafe void InternalDispose()
		{
			if (this.m_isDisposed)
			{
				return;
			}
			// Ending the lookup comes first; if it throws, the buffer is not freed and the
			// disposed flag is not set.
			this.InternalReset();
			Win32Native.free(this.m_lpServiceClassId);
			this.m_isDisposed = true;
		}

		/// <summary>Gets the <see cref="BluetoothDeviceInfo"/> in the collection at the current position of the enumerator.</summary>
		/// <returns>The <see cref="BluetoothDeviceInfo"/> in the collection at the current position of the enumerator.</returns>
		public BluetoothDeviceInfo Current
		{
			get
			{
				if (this.m_isDisposed)
				{
					throw new ObjectDisposedException(this.GetType().Name);
				}
				return this.m_current;
			}
		}

		Object IEnumerator.Current
		{
			get { return this.Current; }
		}

		/// <summary>Resets the enumerator to its initial position, which is before the first element in the collection.</summary>
		public void Reset()
		{
			if (this.m_isDisposed)
			{
				throw new ObjectDisposedException(this.GetType().Name);
			}
			InternalReset();
		}

		/// <summary>Resets the enumerator to its initial position, which is before the first element in the collection.</summary>
		private unsafe void InternalReset()
		{
			void* hLookup = this.m_hLookup;
			// Only an open lookup is ended, so Reset on a fresh or already reset enumerator does
			// nothing.
			if (hLookup != (void*) - 1)
			{
				if (Win32Native.WSALookupServiceEnd(hLookup) == -1)
				{
					throw new SocketException(Win32Native.WSAGetLastError());
				}
				this.m_hLookup = (void*) - 1;
				this.m_current = null;
			}
		}

		/// <summary>Releases all resources used by the Meltazo.Net.Bluetooth.BluetoothServiceEnumerator.</summary>
		public void Dispose()
		{
			this.Dispose(true);
			GC.SuppressFinalize(this);
		}
	}
}
