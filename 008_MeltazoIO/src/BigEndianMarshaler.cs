/*
 * Converts 16-, 32- and 64-bit integers and doubles to and from byte arrays that put the most
 * significant byte first, building each value with shifts and masks, so the result does not depend
 * on the byte order of the executing machine. The static methods do the work. The nested marshaler
 * forwards every call to them, which lets callers that expect an IEndianMarshaler instance get the
 * same bytes. Each reader checks its array and start index before it touches any element.
 */
using System;

namespace Meltazo.IO
{
    /// <summary>
    /// Provides facilities to marshal primitive data between a native binary protocol that uses the opposite byte order to the one
    /// that the executing architecture uses.
    /// </summary>
    [CLSCompliant(false)]
    public static class BigEndianMarshaler
    {
        #region IEndianMarshaler Members
        /// <summary>
        /// Each call returns a fresh forwarding instance. It holds no state, so sharing one
        /// instance or creating many gives the same results.
        /// </summary>
        public static IEndianMarshaler CreateInstance()
        {
            return new EndianMarshaler();
        }
        #endregion

        #region Marshalers
        public static byte[] GetBytes(ushort value)
        {
            // The high byte comes first, so 0x1234 yields { 0x12, 0x34 }.
            return new[] { (byte)((value >> 8) & 0xFF), (byte)(value & 0xFF) };
        }

        public static byte[] GetBytes(short value)
        {
            // The shift on a negative short is arithmetic, but the 0xFF mask keeps only the low
            // eight bits, so -2 (0xFFFE) yields { 0xFF, 0xFE }.
            return new[] { (byte)((value >> 8) & 0xFF), (byte)(value & 0xFF) };
        }

        public static byte[] GetBytes(int value)
        {
            // Shifting by 24, 16, 8 and 0 emits the bytes from most to least significant, so
            // 0x01020304 yields { 0x01, 0x02, 0x03, 0x04 }.
            return new[] { (byte)((value >> 24) & 0xFF), (byte)((value >> 16) & 0xFF), (byte)((value >> 8) & 0xFF), (byte)(value & 0xFF) };
        }

        public static byte[] GetBytes(uint value)
        {
            return new[] { (byte)((value >> 24) & 0xFF), (byte)((value >> 16) & 0xFF), (byte)((value >> 8) & 0xFF), (byte)(value & 0xFF) };
        }

        public static byte[] GetBytes(long value)
        {
            return new[] { (byte)((value >> 56) & 0xFF), (byte)((value >> 48) & 0xFF), (byte)((value >> 40) & 0xFF), (byte)((value >> 32) & 0xFF), (byte)((value >> 24) & 0xFF), (byte)((value >> 16) & 0xFF), (byte)((value >> 8) & 0xFF), (byte)(value & 0xFF) };
        }

        public static byte[] GetBytes(double value)
        {
            return GetBytes(BitConverter.DoubleToInt64Bits(value));
        }

        public static ushort ToUInt16(byte[] value, int startIndex)
        {
            if (value is null)
            {
                throw new ArgumentNullException(nameof(value));
            }

            if (startIndex < 0)
            {
                throw new ArgumentOutOfRangeException(nameof(startIndex), Properties.Resources.ArgumentOutOfRange_NeedNonNegNum);
            }

            // The checks run in a fixed order: null array, then negative index, then an index past
            // the end, then too few bytes left. For a 3-byte array, startIndex 2 passes the first
            // three checks and fails the last one, because 2 > 3 - 2.
            if (startIndex >= value.Length)
            {
                throw new ArgumentOutOfRangeException(nameof(startIndex), Properties.Resources.ArgumentOutOfRange_Index);
            }

            if (startIndex > value.Length - 2)
            {
                throw new ArgumentException(Properties.Resources.Argument_ArrayPlusOffTooSmall);
            }

            // The byte at startIndex is the high byte, so { 0x12, 0x34 } becomes 0x1234.
            return (ushort)(value[startIndex + 1] | value[startIndex + 0] << 8);
        }

        public static uint ToUInt32(byte[] value, int startIndex)
        {
            if (value is null)
            {
                throw new ArgumentNullException(nameof(value));
            }

            if (startIndex < 0)
            {
                throw new ArgumentOutOfRangeException(nameof(startIndex), Properties.Resources.ArgumentOutOfRange_NeedNonNegNum);
            }

            if (startIndex >= value.Length)
            {
                throw new ArgumentOutOfRangeException(nameof(startIndex), Properties.Resources.ArgumentOutOfRange_Index);
            }

            if (startIndex > value.Length - 4)
            {
                throw new ArgumentException(Properties.Resources.Argument_ArrayPlusOffTooSmall);
            }

            // Each byte is cast to uint before it is shifted, so a leading byte of 0x80 or more
            // sets bit 31 without passing through a signed int.
            return (uint)(value[startIndex + 3] | (uint)value[startIndex + 2] << 8 | (uint)value[startIndex + 1] << 16 | (uint)value[startIndex] << 24);
        }

        public static short ToInt16(byte[] value, int startIndex)
        {
            if (value is null)
            {
                throw new ArgumentNullException(nameof(value));
            }

            if (startIndex < 0)
            {
                throw new ArgumentOutOfRangeException(nameof(startIndex), Properties.Resources.ArgumentOutOfRange_NeedNonNegNum);
            }

            if (startIndex >= value.Length)
            {
                throw new ArgumentOutOfRangeException(nameof(startIndex), Properties.Resources.ArgumentOutOfRange_Index);
            }

            if (startIndex > value.Length - 2)
            {
                throw new ArgumentException(Properties.Resources.Argument_ArrayPlusOffTooSmall);
            }

            // The bytes combine into a non-negative int and the cast keeps its low 16 bits, so {
            // 0xFF, 0xFE } gives 0xFFFE, which is -2 in the default unchecked context.
            return (short)(value[startIndex + 1] | value[startIndex + 0] << 8);
        }

        public static int ToInt32(byte[] value, int startIndex)
        {
            if (value is null)
            {
                throw new ArgumentNullException(nameof(value));
            }

            if (startIndex < 0)
            {
                throw new ArgumentOutOfRangeException(nameof(startIndex), Properties.Resources.ArgumentOutOfRange_NeedNonNegNum);
            }

            if (startIndex >= value.Length)
            {
                throw new ArgumentOutOfRangeException(nameof(startIndex), Properties.Resources.ArgumentOutOfRange_Index);
            }

            if (startIndex > value.Length - 4)
            {
                throw new ArgumentException(Properties.Resources.Argument_ArrayPlusOffTooSmall);
            }

            // A leading byte of 0x80 or more shifted left by 24 lands in the sign bit, so { 0xFF,
            // 0xFF, 0xFF, 0xFE } reads back as -2.
            return value[startIndex + 3] | value[startIndex + 2] << 8 | value[startIndex + 1] << 16 | value[startIndex + 0] << 24;
        }

        public static long ToInt64(byte[] value, int startIndex)
        {
            if (value is null)
            {
                throw new ArgumentNullException(nameof(value));
            }

            if (startIndex < 0)
            {
                throw new ArgumentOutOfRangeException(nameof(startIndex), Properties.Resources.ArgumentOutOfRange_NeedNonNegNum);
            }

            if (startIndex >= value.Length)
            {
                throw new ArgumentOutOfRangeException(nameof(startIndex), Properties.Resources.ArgumentOutOfRange_Index);
            }

            if (startIndex > value.Length - 8)
            {
                throw new ArgumentException(Properties.Resources.Argument_ArrayPlusOffTooSmall);
            }

            // Every byte is widened to long before it is shifted. An int shift count only uses its
            // low five bits, so without the cast a shift by 32 would act as a shift by 0 and the
            // upper bytes would land in the wrong place.
            return (long)value[startIndex + 7] | (long)value[startIndex + 6] << 8 | (long)value[startIndex + 5] << 16 | (long)value[startIndex + 4] << 24 | (long)value[startIndex + 3] << 32 | (long)value[startIndex + 2] << 40 | (long)value[startIndex + 1] << 48 | (long)value[startIndex + 0] << 56;
        }

        public static double ToDouble(byte[] value, int startIndex)
        {
            // Relies on ToInt64 for all argument checks, so an array with fewer than eight bytes
            // after startIndex throws here too.
            return BitConverter.Int64BitsToDouble(ToInt64(value, startIndex));
        }
        #endregion

        #region EndianMarshaler: Nested Type
        /// <summary>
        /// Adapts the static methods to IEndianMarshaler by forwarding each call with its arguments
        /// unchanged. The instance and static forms therefore always agree, and any change to the
        /// byte layout only needs to be made in the static methods.
        /// </summary>
        private class EndianMarshaler : IEndianMarshaler
        {
            #region IEndianMarshaler Members
            public byte[] GetBytes(ushort value)
            {
                return BigEndianMarshaler.GetBytes(value);
            }

            public byte[] GetBytes(short value)
            {
                return BigEndianMarshaler.GetBytes(value);
            }

            public byte[] GetBytes(int value)
            {
                return BigEndianMarshaler.GetBytes(value);
            }

            public byte[] GetBytes(uint value)
            {
                return BigEndianMarshaler.GetBytes(value);
            }

            public byte[] GetBytes(long value)
            {
                return BigEndianMarshaler.GetBytes(value);
            }

            public byte[] GetBytes(double value)
            {
                return BigEndianMarshaler.GetBytes(value);
            }

            public ushort ToUInt16(byte[] value, int startIndex)
            {
                return BigEndianMarshaler.ToUInt16(value, startIndex);
            }

            public uint ToUInt32(byte[] value, int startIndex)
            {
                return BigEndianMarshaler.ToUInt32(value, startIndex);
            }

            public short ToInt16(byte[] value, int startIndex)
            {
                return BigEndianMarshaler.ToInt16(value, startIndex);
            }

            public int ToInt32(byte[] value, int startIndex)
            {
                return BigEndianMarshaler.ToInt32(value, startIndex);
            }

            public long ToInt64(byte[] value, int startIndex)
            {
                return BigEndianMarshaler.ToInt64(value, startIndex);
            }

            public double ToDouble(byte[] value, int startIndex)
            {
                return BigEndianMarshaler.ToDouble(value, startIndex);
            }
            #endregion
        }
        #endregion
    }
}
