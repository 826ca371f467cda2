using System;
using System.Net.Sockets;
using System.Runtime.ExceptionServices;
#pragma warning disable SA1503, SA1101


namespace Meltazo.Net.Bluetooth
{
    /// <summary>A helper class to initialize and uninitialize the bluetooth library.</summary>
    internal sealed partial class BluetoothLibrary : IDisposable
    {
        /// <summary>
        /// s_syncObject guards both s_library and every instance's m_initialized.
        /// </summary>
        private static object s_syncObject = new object();
        private static BluetoothLibrary s_library;
        private bool m_initialized;

        // it is private to make the ctor safe from getting called accidentially.
        private BluetoothLibrary()
        {
        }

        ~BluetoothLibrary()
        {
            this.Dispose(false);
        }

        /// <summary>
        /// Does its work at most once per instance. m_initialized is cleared first, so a Dispose
        /// followed by the finalizer does not call WSACleanup twice.
        /// </summary>
        private void Cleanup()
        {
            lock (BluetoothLibrary.s_syncObject)
            {
                if (this.m_initialized)
                {
                    // Cleanup by decreasing the reference count for the library.
                    // The library is uninitialized when it reaches zero.
                    m_initialized = false;

                    if (s_library != null)
                    {
                        s_library = null;

                        if (Win32Native.WSACleanup() == -1)
                        {
                            throw new SocketException(Win32Native.WSAGetLastError());
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Ensures that the library has been successfully initialized and ready to issue
        /// any kind of api calls.
        /// </summary>
        public static void EnsureInitialized()
        {
            lock (BluetoothLibrary.s_syncObject)
            {
                // A new instance is created once a prior one was cleaned up, so the library can
                // start again after disposal.
                if ((s_library == null) || (s_library.m_initialized == false))
                {
                    BluetoothLibrary library = new BluetoothLibrary();
                    library.Initialize();
                    s_library = library;
                }
            }
        }

        /// <summary>Releases unmanaged resources used by <see cref="BluetoothLibrary" /> and optionally releases managed resources.</summary>
        [HandleProcessCorruptedStateExceptions]
        protected void Dispose(bool disposing)
        {
            // Both paths do the same work, because Winsock startup is process state that must be
            // released even from the finalizer.
            if (disposing)
            {
                Cleanup();
            }
            else
            {
                Cleanup();
            }
        }

        /// <summary>Releases all resources used by <see cref="BluetoothLibrary" />.</summary>
        public void Dispose()
        {
            this.Dispose(true);
            GC.SuppressFinalize(this);
        }
    }
}
