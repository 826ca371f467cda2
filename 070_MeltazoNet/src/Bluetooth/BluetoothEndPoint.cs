using System;
using System.Net;
using System.Net.Sockets;
using System.Runtime.InteropServices;

namespace Meltazo.Net.Bluetooth
{
	/// <summary>
	/// 
	/// </summary>
	[Serializable]
    public class BluetoothEndPoint : EndPoint, IEquatable<BluetoothEndPoint>
    {
		/// <summary>
		/// Port is kept within MinPort..MaxPort (0..30) or equal to AnyPort (-1); the constructors
		/// and the Port setter enforce this through IsValidPort.
		/// </summary>
		private BluetoothAddress m_address;
        private System.Guid m_serviceClassId;
        private int m_port;
        /// <summary></summary>
        public static int MaxPort = 30;    // inclusive
        /// <summary></summary>
        public static int MinPort = 0;   // inclusive
        /// <summary></summary>
        public static int AnyPort = -1;


		// Private Methods //


		private void InternalInitialize(BluetoothAddress address, System.Guid serviceClassId, int port)
        {
            // Validation runs before any field is set, so a bad port leaves the fields untouched.
            if (!IsValidPort(port))
				throw new ArgumentOutOfRangeException("port");


			m_port = port;
			m_address = address;
			m_serviceClassId = serviceClassId;
		}


		// Constructors //

		/// <summary>
		/// Initializes a new instance of the <see cref="BluetoothEndPoint"/> class.
		/// </summary>
		/// <param name="address">The address.</param>
		/// <param name="serviceClassId">The service class id.</param>
		/// <param name="port">A value between [0..30].</param>
		public BluetoothEndPoint(BluetoothAddress address, System.Guid serviceClassId, int port)
        {
            InternalInitialize(address, serviceClassId, port);
        }


		/// <summary>
		/// Initializes a new instance of the <see cref="BluetoothEndPoint"/> class.
		/// </summary>
		/// <param name="address">The address.</param>
		/// <param name="serviceClassId">The service class id.</param>
		public BluetoothEndPoint(BluetoothAddress address, System.Guid serviceClassId)
        {
            // Port 0 is used when none is given, not AnyPort.
            InternalInitialize(address, serviceClassId, 0);
        }


		/// <summary>
		/// Initializes a new instance of the <see cref="BluetoothEndPoint"/> class.
		/// </summary>
		/// <param name="address">The address.</param>
		/// <param name="port">A value between [0..30].</param>
		public BluetoothEndPoint(BluetoothAddress address, int port)
        {
            InternalInitialize(address, System.Guid.Empty, port);
        }


		/// <summary>
		/// Initializes a new instance of the <see cref="BluetoothEndPoint"/> class.
		/// </summary>
		/// <param name="address">The address.</param>
		/// <param name="port">The port.</param>
		public BluetoothEndPoint(long address, int port)
		{
			BluetoothAddress bluetoothAddress = new BluetoothAddress(address);

			InternalInitialize(bluetoothAddress, System.Guid.Empty, port);
		}


		/// <summary>
		/// Initializes a new instance of the <see cref="BluetoothEndPoint"/> class.
		/// </summary>
		public BluetoothEndPoint()
        {
            InternalInitialize(new BluetoothAddress(), System.Guid.Empty, 0);
        }


		// Public Methods //

		/// <summary>
		/// 
		/// </summary>
		/// <param name="port"></param>
		/// <returns></returns>
		[return: MarshalAs(UnmanagedType.U1)]
		public static bool IsValidPort(int port)
        {
            // AnyPort (-1) is accepted as a wildcard even though it lies outside MinPort..MaxPort.
            if (port == AnyPort)
                return true;


			bool isValid = port <= MaxPort && port >= MinPort;


			return isValid;
        }


		/// <summary>
		/// 
		/// </summary>
		/// <param name="socketAddress"></param>
		/// <returns></returns>
		public override EndPoint Create(SocketAddress socketAddress)
        {
            // The size of 30 matches Serialize: 2 family bytes, 6 address, 2 reserved, 16 service
            // class id and 4 port bytes.
            if (socketAddress.Family != this.AddressFamily)
                throw new ArgumentException("net_InvalidAddressFamily", "socketAddress");
            if (socketAddress.Size != 30)
                throw new ArgumentException("net_InvalidSocketAddressSize", "socketAddress");


			// Read the raw bytes that make-up the BluetoothAddress part of the SocketAddress
			long rawAddress = default(long);

            // Bytes 2..9 are read from the highest index down, so byte 2 ends up least significant
            // (little-endian). This covers the 6 address bytes and the 2 reserved bytes; for
            // example bytes 01 02 03 04 05 06 00 00 give 0x060504030201.
            for (int i = sizeof(Int64) - 1; i >= 0; i--)
            {
                rawAddress <<= 8;
                rawAddress |= socketAddress[i + 2];
            }


			// Read the raw bytes that make-up the ServiceClassId part of the SocketAddress
			byte[] rawServiceClassId = new byte[16];

			for (int i = 0; i < rawServiceClassId.Length; i++)
			{
				// The service class id starts at offset 10, after the family, address and reserved
				// bytes.
				rawServiceClassId[i] = socketAddress[i + 10];
			}


			// Convert the bytes to the actual data types and return them within a new EndPoint
			Guid serviceClassId = new Guid(rawServiceClassId);
			// The port is rebuilt little-endian from offsets 26..29; an out-of-range value makes
			// the constructor below throw ArgumentOutOfRangeException.
			int port = socketAddress[26] | socketAddress[27] << 8 | socketAddress[28] << 16 | socketAddress[29] << 24;
			BluetoothAddress address = new BluetoothAddress(rawAddress);


			return new BluetoothEndPoint(address, serviceClassId, port);
        }

		/// <summary>
		/// 
		/// </summary>
		/// <param name="obj"></param>
		/// <returns></returns>
		[return: MarshalAs(UnmanagedType.U1)]
		public override bool Equals(object obj)
		{
			if (object.ReferenceEquals(obj, null))
				return false;

			// The exact type must match, so subclasses never compare equal to this type.
			if (obj.GetType() != typeof(BluetoothEndPoint))
				return false;

			return this.Equals((BluetoothEndPoint)obj);
		}

		/// <summary>
		/// 
		/// </summary>
		/// <param name="other"></param>
		/// <returns></returns>
		[return: MarshalAs(UnmanagedType.U1)]
		public virtual bool Equals(BluetoothEndPoint other)
        {
            // If other is null then it is impossible for it to be equal to this instance
            if (other == null)
                return false;


			// Members are well known and that are inherently "equatable", so there is no surprise with a direct .Equals() comparison
			bool isEqual = other.m_address.Equals(m_address) && other.m_port.Equals(m_port) && other.m_serviceClassId.Equals(m_serviceClassId);


			return isEqual;
        }


		/// <summary>
		/// 
		/// </summary>
		/// <returns></returns>
		public override int GetHashCode()
        {
			// Just XOR the hash for the 3 members
            return (m_serviceClassId.GetHashCode() ^ m_address.GetHashCode() ^ m_port);
		}


		/// <summary>
		/// 
		/// </summary>
		/// <returns></returns>
		public override SocketAddress Serialize()
		{
			const int AddressBytes = 6;
			const int ReservedBytes = 2;
			const int GuidBytes = 16;
			const int PortBytes = 4;
			// 2 + 6 + 2 + 16 + 4 = 30, the size Create requires.
			const int TotalNumberOfBytes = 2 + AddressBytes + ReservedBytes + GuidBytes + PortBytes;


			SocketAddress socketAddress = new SocketAddress(this.AddressFamily, TotalNumberOfBytes);

			/* 2-bytes OF AddressFamily */
			int currentOffset = 2;


			/* 6-bytes */
			byte[] rawAddress = this.Address.GetAddressBytes();
			// Assumes GetAddressBytes returns 6 bytes; any other length shifts every later field
			// away from the offsets Create reads.
			for (int i = 0; i < rawAddress.Length; i++)
			{
				socketAddress[currentOffset++] = rawAddress[i];
			}

			/* 2-bytes (Reserved) */
			socketAddress[currentOffset++] = 0;
			socketAddress[currentOffset++] = 0;

			/* 16-bytes */
			byte[] rawServiceClassIdData = this.m_serviceClassId.ToByteArray();
			for (int i = 0; i < rawServiceClassIdData.Length; i++)
			{
				socketAddress[currentOffset++] = rawServiceClassIdData[i];
			}

			/* 4-bytes */
			byte[] rawPortData = BitConverter.GetBytes(this.Port);
			// BitConverter uses machine byte order, which matches Create's little-endian read only
			// on little-endian hosts.
			for (int i = 0; i < rawPortData.Length; i++)
			{
				socketAddress[currentOffset++] = rawPortData[i];
			}


			return socketAddress;
		}


		/// <summary>
		/// 
		/// </summary>
		public override AddressFamily AddressFamily
        {
            get
            {
                return BluetoothAddress.AddressFamily;
            }
        }


		/// <summary>
		/// 
		/// </summary>
		public BluetoothAddress Address
        {
            get
            {
                return m_address;
            }
            set
            {
                m_address = value;
            }
        }


		/// <summary>
		/// 
		/// </summary>
		public int Port
        {
            get
            {
                return m_port;
            }
            set
            {
				if (!IsValidPort(value))
					throw new ArgumentOutOfRangeException("value");


				m_port = value;
			}
		}


		/// <summary>
		/// 
		/// </summary>
		public System.Guid ServiceClassId
        {
            get
            {
                return m_serviceClassId;
            }
            set
            {
                m_serviceClassId = value;
            }
        }
    }
}
