using System;
using System.Collections.Generic;
using System.Collections;
using System.Net.Sockets;
using System.Runtime.ExceptionServices;

#pragma warning disable SA1503, SA1101


namespace Meltazo.Net.Bluetooth
{
    /// <summary>A class to enumerate through the handles to bluetooth devices.</summary>
    internal sealed partial class BluetoothDeviceEnumerator : IEnumerator<BluetoothDeviceInfo>
    {
        /// <summary>
        /// -1 marks "no open lookup". m_current is null before the first element and after a reset.
        /// </summary>
        private unsafe void* m_hLookup;
        private BluetoothDeviceInfo m_current;
        private bool m_isDisposed;

        /// <summary>Releases the unmanaged resources used by the Meltazo.Net.Bluetooth.BluetoothDeviceEnumerator and optionally releases the managed resources.</summary>
        /// <param name="disposing">true to release both managed and unmanaged resources; false to release only unmanaged resources.</param>
        [HandleProcessCorruptedStateExceptions]
        protected void Dispose(bool disposing)
        {
            // Both paths end the lookup, because the lookup handle is native state that the
            // finalizer must also release.
            if (disposing)
            {
                this.InternalReset();
                this.m_isDisposed = true;
            }
            else
            {
                this.InternalReset();
                this.m_isDisposed = true;
            }
        }

        /// <summary>initializes a new instance of the Meltazo.Net.Bluetooth.BluetoothDeviceEnumerator class.</summary>
        public unsafe BluetoothDeviceEnumerator()
        {
            this.m_hLookup = (void*)-1;
            this.m_current = null;
        }

        ~BluetoothDeviceEnumerator()
        {
            this.Dispose(false);
        }

        /// <summary>Gets the <see cref="BluetoothDeviceInfo"/> in the collection at the current position of the enumerator.</summary>
        /// <returns>The <see cref="BluetoothDeviceInfo"/> in the collection at the current position of the enumerator.</returns>
        public BluetoothDeviceInfo Current
        {
            get
            {
                // Before the first MoveNext this returns null rather than throwing.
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

        /// <summary>Releases all resources used by the Meltazo.Net.Bluetooth.BluetoothDeviceEnumerator.</summary>
        public void Dispose()
        {
            this.Dispose(true);
            GC.SuppressFinalize(this);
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

            // Only an open lookup is ended, so repeated resets, or Dispose after Reset, do nothing
            // more. If ending fails, the exception propagates and the handle and current element
            // are kept.
            if (hLookup != (void*)-1)
            {
                if (-1 == Win32Native.WSALookupServiceEnd(hLookup))
                {
                    throw new SocketException(Win32Native.WSAGetLastError());
                }
                this.m_hLookup = (void*)-1;
                this.m_current = null;
            }
        }
    }
}
