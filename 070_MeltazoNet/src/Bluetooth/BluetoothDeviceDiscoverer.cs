using System;
using System.Collections;
using System.Collections.Generic;
using System.Net.Sockets;
using System.Runtime.InteropServices;

#pragma warning disable SA1503, SA1502, SA1101


namespace Meltazo.Net.Bluetooth
{
    /// <summary>A class to discover bluetooth devices.</summary>
    internal class BluetoothDeviceDiscoverer : IEnumerable<BluetoothDeviceInfo>
    {
        /// <summary>
        /// Guid.Empty means no service filter.
        /// </summary>
        Guid m_serviceId;
        String m_serviceName;

        /// <summary>initializes a new instance of the <see cref="BluetoothDeviceDiscoverer" />class with a specified service GUID, service class ID, and service name.</summary>
        public BluetoothDeviceDiscoverer(Guid serviceId, String serviceName)
        {
            m_serviceId = serviceId;
            m_serviceName = serviceName;
        }

        /// <summary>initializes a new instance of the <see cref="BluetoothDeviceDiscoverer" /> class with a specified service GUID and service class ID.</summary>
        public BluetoothDeviceDiscoverer(Guid serviceId)
        {
            m_serviceId = serviceId;
            // A null name accepts any service name within the class.
            m_serviceName = null;
        }

        /// <summary>initializes a new instance of the <see cref="BluetoothDeviceDiscoverer" /> class with no device class ID.</summary>
        public BluetoothDeviceDiscoverer()
        {
            m_serviceId = Guid.Empty;
            m_serviceName = null;

        }

        /// <summary>Returns an instance of the enumeration tailored for using the no generic <see cref="IEnumerator" />
        /// </summary>
        /// <returns>Returns an <see cref="IEnumerator" /> object that implements the <see cref="IEnumerator{BluetoothDeviceInfo}" />  interface.</returns>
        public virtual IEnumerator NonGenericGetEnumerator()
        {
            return this.GetEnumerator();
        }

        IEnumerator IEnumerable.GetEnumerator()
        {
            return this.NonGenericGetEnumerator();
        }


        /// <summary>An <see cref="IEnumerator" /> object which iterates through the Bluetooth device list.</summary>
        /// <returns>Returns an <see cref="IEnumerator" /> object that implements the <see cref="IEnumerator{BluetoothDeviceInfo}" />  interface.</returns>
        public virtual IEnumerator<BluetoothDeviceInfo> GetEnumerator()
        {
            // Without a service class every device is listed with no service lookups, and any
            // stored name is ignored. Otherwise each device costs one service lookup.
            if (m_serviceId == Guid.Empty)
            {
                return new BluetoothDeviceEnumerator();
            }
            else
            {
                return new BluetoothDevice2Enumerator(m_serviceId, m_serviceName);
            }
        }
    }
}
