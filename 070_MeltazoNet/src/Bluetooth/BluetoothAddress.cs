/*
 * Holds a Bluetooth device address as a 48-bit value in the low bits of a long. The address is
 * built either from six bytes or from a long that IsValidAddress checks. The byte constructor and
 * GetAddressBytes both put the least significant byte first, so converting one way and then back
 * returns the same value. Equality, hashing and the operators compare only the stored long. Parse
 * and TryParse both go through InternalParse and differ only in how a failed parse reaches the
 * caller.
 */
using System;
using System.Net.Sockets;

namespace Meltazo.Net.Bluetooth
{
    /// <summary>
    /// A 48 bit Bluetooth device address.
    /// </summary>
    [Serializable]
    public partial struct BluetoothAddress : IEquatable<BluetoothAddress>
    {
        #region Public/Static Variables
        /// <summary>
        /// Upper bound of the 48-bit range, the same value IsValidAddress compares against.
        /// </summary>
        public static long MaxAddress = 0xFFFFFFFFFFFFL;
        public static long MinAddress = 0L;
        /// <summary>
        /// All-zero address; because zero is a valid address, this equals
        /// default(BluetoothAddress).
        /// </summary>
        public static BluetoothAddress Null = new BluetoothAddress(0L);
        #endregion

        #region Private/Static Variables
        private const int AF_BTH = 32;
        private static int BluetoothAddressLength = 6;
        /// <summary>
        /// Cast from the raw constant and exposed through the AddressFamily property.
        /// </summary>
        private static AddressFamily BluetoothAddressFamily = (AddressFamily)AF_BTH;
        #endregion

        #region Private Variables
        private long m_address;
        #endregion

        #region Constructors

        public BluetoothAddress(byte[] address)
        {
            if (address == null)
            {
                throw new ArgumentNullException("address");
            }

            if (address.Length != 6)
            {
                throw new ArgumentException(StringResources.Argument_BadBluetoothAddress, "address");
            }

            m_address = 0L;
            // Loops from the last byte down, so address[5] becomes the most significant byte:
            // {0x01,0x02,0x03,0x04,0x05,0x06} gives 0x060504030201. Six bytes fill at most 48
            // bits, so no range check is needed here.
            for (int i = 5; i >= 0; i--)
            {
                m_address = (m_address << 8) | address[i];
            }
        }

        public BluetoothAddress(long newAddress)
        {
            if (!IsValidAddress(newAddress))
            {
                throw new ArgumentOutOfRangeException("newAddress");
            }

            m_address = newAddress;
        }

        #endregion

        #region Public Properties

        public static AddressFamily AddressFamily
        {
            get { return BluetoothAddressFamily; }
        }

        #endregion

        #region Public Methods

        public static bool IsValidAddress(long address)
        {
            // The unsigned cast turns any negative long into a huge value, so -1
            // (0xFFFFFFFFFFFFFFFF) fails while 0 and 0xFFFFFFFFFFFF pass.
            return (ulong)address <= 0xFFFFFFFFFFFFUL;
        }

        public override bool Equals(object obj)
        {
            if (obj == null)
            {
                return false;
            }

            // Only a boxed BluetoothAddress can compare equal; a boxed long holding the same value
            // does not.
            if (obj.GetType() != typeof(BluetoothAddress))
            {
                return false;
            }

            return m_address == ((BluetoothAddress)obj).m_address;
        }

        public bool Equals(BluetoothAddress other)
        {
            return m_address == other.m_address;
        }

        public static bool operator ==(BluetoothAddress left, BluetoothAddress right)
        {
            return left.m_address == right.m_address;
        }

        public static bool operator !=(BluetoothAddress left, BluetoothAddress right)
        {
            return left.m_address != right.m_address;
        }

        public override int GetHashCode()
        {
            return m_address.GetHashCode();
        }

        public byte[] GetAddressBytes()
        {
            byte[] bytes = new byte[6];
            bytes[0] = (byte)m_address;
            bytes[1] = (byte)(m_address >> 8);
            bytes[2] = (byte)(m_address >> 16);
            bytes[3] = (byte)(m_address >> 24);
            bytes[4] = (byte)(m_address >> 32);
            bytes[5] = (byte)(m_address >> 40);
            return bytes;
        }

        public long ToInt64()
        {
            return m_address;
        }

        public static BluetoothAddress Parse(string value)
        {
            BluetoothAddress? result = InternalParse(value, false);
            // If InternalParse returns null here, reading Value throws InvalidOperationException.
            return result.Value;
        }

        public static bool TryParse(string value, out BluetoothAddress address)
        {
            BluetoothAddress? result = InternalParse(value, true);
            // On failure the out value is the all-zero address, equal to Null.
            address = result.GetValueOrDefault();
            return result.HasValue;
        }

        #endregion
    }
}
