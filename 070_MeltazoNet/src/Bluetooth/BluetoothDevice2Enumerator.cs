using System;
using System.Collections.Generic;
using System.Collections;
using System.Runtime.ExceptionServices;

#pragma warning disable SA1503, SA1101


namespace Meltazo.Net.Bluetooth
{
    /// <summary>A class to enumerate through the handles to a Bluetooth device which has a particular service.</summary>
    internal sealed class BluetoothDevice2Enumerator : IEnumerator<BluetoothDeviceInfo>
    {
        private String m_serviceName;
        private Guid m_serviceId;
        /// <summary>
        /// Wraps the plain device enumerator and keeps only the devices that offer the requested
        /// service.
        /// </summary>
        private BluetoothDeviceEnumerator m_inner;
        private BluetoothDeviceInfo m_current;

        /// <summary>Releases the unmanaged resources used by the <see cref="BluetoothDevice2Enumerator" /> and optionally releases the managed resources.</summary>
        /// <param name="disposing">true to release both managed and unmanaged resources; false to release only unmanaged resources.</param>
        protected void Dispose(bool disposing)
        {
            // There is no finalizer here; the inner enumerator's own finalizer ends its lookup.
            if (disposing)
            {
                ((IDisposable)this.m_inner).Dispose();
            }
        }


        /// <summary>initializes a new instance of the <see cref="BluetoothDevice2Enumerator" /> class.</summary>
        public BluetoothDevice2Enumerator(Guid serviceId, string serviceName)
        {
            this.m_serviceName = serviceName;
            this.m_serviceId = serviceId;
            this.m_inner = new BluetoothDeviceEnumerator();
            this.m_current = null;
        }


        /// <summary>Advances the enumerator to the next element of the collection.</summary>
        /// <returns>true if the enumerator was successfully advanced to the next element; false if the enumerator has passed the end of the collection.</returns>
        public bool MoveNext()
        {
            while (m_inner.MoveNext())
            {
                BluetoothDeviceInfo temp = m_inner.Current;

                // Runs one service lookup per device. A device without a matching service, or with
                // a different service name when a name is set, is skipped.
                BluetoothEndPoint endPoint = BluetoothServiceDiscoverer.DetermineEndPoint(temp.EndPoint.Address, m_serviceId, m_serviceName);
                if(endPoint != null)
                {
                    m_current = temp;

                    // The port is written onto the endpoint of the info taken from the inner
                    // enumerator, so the returned device already carries the service's port.
                    m_current.EndPoint.Port = endPoint.Port;

                    return true;
                }

            }

            // m_current is not cleared here, so after the end Current still returns the last
            // match.
            return false;
        }

        /// <summary>Gets the element in the collection at the current position of the enumerator.</summary>
        /// <returns>Returns <see cref="BluetoothDeviceInfo" /> in the collection at the current position of the enumerator.</returns>
        public BluetoothDeviceInfo Current
        {
            get { return this.m_current; }
        }

        Object IEnumerator.Current
        {
            get { return this.Current; }
        }

        /// <summary>Resets the enumerator to its initial position, which is before the first element in the collection.</summary>
        public void Reset()
        {
            this.m_current = null;
            this.m_inner.Reset();
        }

        /// <summary>Releases all resources used by the <see cref="BluetoothDevice2Enumerator" />.</summary>
        public void Dispose()
        {
            this.Dispose(true);
            GC.SuppressFinalize(this);
        }
    }
}
