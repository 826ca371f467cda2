/*
 * Converts integers and doubles to byte arrays that hold the least significant byte first, and
 * back, by shifting, so the result does not depend on the byte order of the machine. Every
 * GetBytes overload widens its value to ulong and writes the low size bytes. Every To... method
 * reads size bytes through Read, which checks the arguments and assembles the bytes from the
 * highest address down. Doubles travel as their IEEE 754 bit pattern, and CreateInstance wraps the
 * same static methods in an IEndianMarshaler object for code that works through the interface.
 */
using System;

namespace Meltazo.IO
{
    /// <summary>
    /// Marshals primitive data to and from a binary protocol that sends the least significant byte
    /// first; the argument checks are those of BigEndianMarshaler.
    /// </summary>
    [CLSCompliant(false)]
    public static class LittleEndianMarshaler
    {
        public static IEndianMarshaler CreateInstance()
        {
            return new EndianMarshaler();
        }

        public static byte[] GetBytes(ushort value) { return GetBytes((ulong)value, 2); }

        /// <summary>
        /// A negative short sign-extends when it is cast to ulong, but only the low two bytes are
        /// written, so -2 gives { 0xFE, 0xFF }.
        /// </summary>
        public static byte[] GetBytes(short value) { return GetBytes((ulong)value, 2); }

        public static byte[] GetBytes(int value) { return GetBytes((ulong)value, 4); }

        public static byte[] GetBytes(uint value) { return GetBytes((ulong)value, 4); }

        public static byte[] GetBytes(long value) { return GetBytes((ulong)value, 8); }

        /// <summary>
        /// The double's bits go through the long overload, so its eight bytes keep the IEEE 754
        /// layout in little-endian order.
        /// </summary>
        public static byte[] GetBytes(double value) { return GetBytes(BitConverter.DoubleToInt64Bits(value)); }

        public static ushort ToUInt16(byte[] value, int startIndex) { return (ushort)Read(value, startIndex, 2); }

        public static uint ToUInt32(byte[] value, int startIndex) { return (uint)Read(value, startIndex, 4); }

        /// <summary>
        /// The cast keeps only the low bits, so { 0xFE, 0xFF } reads back as -2.
        /// </summary>
        public static short ToInt16(byte[] value, int startIndex) { return (short)Read(value, startIndex, 2); }

        public static int ToInt32(byte[] value, int startIndex) { return (int)Read(value, startIndex, 4); }

        public static long ToInt64(byte[] value, int startIndex) { return (long)Read(value, startIndex, 8); }

        public static double ToDouble(byte[] value, int startIndex) { return BitConverter.Int64BitsToDouble(ToInt64(value, startIndex)); }

        // For example, 0x1234 as two bytes gives { 0x34, 0x12 }.
        static byte[] GetBytes(ulong value, int size)
        {
            var bytes = new byte[size];
            for (int i = 0; i < size; i++)
            {
                bytes[i] = (byte)(value >> (8 * i));
            }
            return bytes;
        }

        static ulong Read(byte[] value, int startIndex, int size)
        {
            if (value is null)
            {
                throw new ArgumentNullException(nameof(value));
            }

            if (startIndex < 0)
            {
                throw new ArgumentOutOfRangeException(nameof(startIndex), Properties.Resources.ArgumentOutOfRange_NeedNonNegNum);
            }

            // Checked before the size test, so a start index past the end gets the index message
            // rather than the array-too-small one.
            if (startIndex >= value.Length)
            {
                throw new ArgumentOutOfRangeException(nameof(startIndex), Properties.Resources.ArgumentOutOfRange_Index);
            }

            // Example: a 4-byte array with startIndex 1 and size 4 fails here, since 1 > 4 - 4.
            if (startIndex > value.Length - size)
            {
                throw new ArgumentException(Properties.Resources.Argument_ArrayPlusOffTooSmall);
            }

            ulong result = 0;
            // Walks from the highest byte down and shifts left each time, so the byte at
            // startIndex ends up lowest: { 0x34, 0x12 } gives 0x1234.
            for (int i = size - 1; i >= 0; i--)
            {
                result = (result << 8) | value[startIndex + i];
            }
            return result;
        }

        /// <summary>
        /// Holds no state; each member forwards to the static method of the same name.
        /// </summary>
        private class EndianMarshaler : IEndianMarshaler
        {
            public byte[] GetBytes(ushort value) { return LittleEndianMarshaler.GetBytes(value); }

            public byte[] GetBytes(short value) { return LittleEndianMarshaler.GetBytes(value); }

            public byte[] GetBytes(int value) { return LittleEndianMarshaler.GetBytes(value); }

            public byte[] GetBytes(uint value) { return LittleEndianMarshaler.GetBytes(value); }

            public byte[] GetBytes(long value) { return LittleEndianMarshaler.GetBytes(value); }

            public byte[] GetBytes(double value) { return LittleEndianMarshaler.GetBytes(value); }

            public ushort ToUInt16(byte[] value, int startIndex) { return LittleEndianMarshaler.ToUInt16(value, startIndex); }

            public uint ToUInt32(byte[] value, int startIndex) { return LittleEndianMarshaler.ToUInt32(value, startIndex); }

            public short ToInt16(byte[] value, int startIndex) { return LittleEndianMarshaler.ToInt16(value, startIndex); }

            public int ToInt32(byte[] value, int startIndex) { return LittleEndianMarshaler.ToInt32(value, startIndex); }

            public long ToInt64(byte[] value, int startIndex) { return LittleEndianMarshaler.ToInt64(value, startIndex); }

            public double ToDouble(byte[] value, int startIndex) { return LittleEndianMarshaler.ToDouble(value, startIndex); }
        }
    }
}
