using System;
using System.Collections;
using System.Collections.Generic;
using System.Net.Sockets;
using System.Runtime.InteropServices;

#pragma warning disable SA1503, SA1502, SA1101


namespace Meltazo.Net.Bluetooth
{
    /// <summary>A class to discover bluetooth services.</summary>
    internal class BluetoothServiceDiscoverer : IEnumerable<BluetoothDeviceInfo>
    {
        /// <summary>
        /// Stores only the query. Each GetEnumerator call starts a separate lookup through a new
        /// enumerator.
        /// </summary>
        BluetoothAddress m_address;
        Guid m_serviceClassId;

        /// <summary>An <see cref="IEnumerator" /> object which iterates through the service list.</summary>
        /// <param name="address">A <see cref="BluetoothAddress" /> containing the address of the device.</param>
        /// <param name="serviceClassId">A <see cref="Guid" /> containing the service class id of the service.</param>
        public BluetoothServiceDiscoverer(BluetoothAddress address, Guid serviceClassId)
        {
            m_address = address;

            m_serviceClassId = serviceClassId;
        }

        /// <summary>Returns an instance of the enumeration tailored for using the no generic <see cref="IEnumerator" /></summary>
        /// <returns>Returns an <see cref="IEnumerator" /> object that implements the <see cref="IEnumerator{BluetoothDeviceInfo}" />  interface.</returns>
        public virtual IEnumerator NonGenericGetEnumerator()
        {
            // Virtual so that a subclass overriding GetEnumerator also changes the non-generic
            // path.
            return this.GetEnumerator();
        }

        IEnumerator IEnumerable.GetEnumerator()
        {
            return this.NonGenericGetEnumerator();
        }

        /// <summary>An <see cref="IEnumerator" /> object which iterates through the service list.</summary>
        /// <returns>Returns an <see cref="IEnumerator" /> object that implements the <see cref="IEnumerator{BluetoothDeviceInfo}" /> interface.</returns>
        public virtual IEnumerator<BluetoothDeviceInfo> GetEnumerator()
        {
            return new BluetoothServiceEnumerator(m_address, m_serviceClassId);
        }


        /// <summary>Determines whether the device supports a particular <see cref="Guid" /> service where the specified <see cref="Guid" /> of the service class ID is a service name.</summary>
        /// <param name="address">A <see cref="BluetoothAddress" /> of the device to find.</param>
        /// <param name="serviceClassId">A <see cref="Guid" /> of the service class ID of the service to find.</param>
        /// <param name="serviceName">A <see cref="string" /> of the service name of the service to find.</param>
        /// <returns>Returns a <see cref="BluetoothEndPoint" /> containing the endpoint of the service.</returns>
        public static BluetoothEndPoint DetermineEndPoint(BluetoothAddress address, Guid serviceClassId, string serviceName)
        {
            // The using block ends the lookup and releases its native memory, even when returning
            // early from inside the loop.
            using (BluetoothServiceEnumerator serviceEnumerator = new BluetoothServiceEnumerator(address, serviceClassId))
            {
                while (serviceEnumerator.MoveNext())
                {
                    BluetoothDeviceInfo info = serviceEnumerator.Current;

                    // A null name accepts the first service of the class. Otherwise names compare
                    // ordinally, ignoring case, so "serial port" matches "Serial Port".
                    if (serviceName != null
                        && String.Compare(info.Name, serviceName, StringComparison.OrdinalIgnoreCase) != 0)
                    {
                        continue;
                    }

                    return info.EndPoint;
                }
            }

            // Returns null when no service matches, including when the device offers the class
            // only under other names.
            return null;
        }
    }
}
