namespace Meltazo.Calibration.Devices.XL
{
    using System;
    using System.Diagnostics.CodeAnalysis;
    using Meltazo.IO;

    /// <summary>
    /// Describes XL-80 packets.
    /// </summary>
    public class XL80Packet
    {
        /// <summary>
        /// The length of an XL-80 Assembly.
        /// </summary>
        public const int Length = 64;

        /// <summary>
        /// The number of increments in an XL-80 Assembly.
        /// </summary>
        public const int NumberOfFrames = 10;

        /// <summary>
        /// Gets the collection of increments.
        /// </summary>
        [SuppressMessage("Microsoft.Performance", "CA1819:PropertiesShouldNotReturnArrays")]
        public XLPacketIncrement[] Increments
        {
            get { return m_increments; }
        }

        /// <summary>
        /// Gets or sets the laser state.
        /// </summary>
        public XLLaserState LaserState
        {
            // NumberOfFrames is 10, which is the shift for bits 10 to 12 of the 0x1C00 mask;
            // changing the frame count would move this field.
            get { return (XLLaserState)(((int)LaserStatus & 0x1C00) >> NumberOfFrames); }
            set
            {
                int state = (int)value;
                // Only bits 10 to 12 are replaced; all other status bits are kept.
                int mask = ~0x1C00;
                int status = (int)LaserStatus & mask;
                status |= state << NumberOfFrames;
                LaserStatus = (XLLaserStatus)status;
            }
        }

        /// <summary>
        /// Gets or sets the laser status.
        /// </summary>
        public XLLaserStatus LaserStatus { get; set; }

        /// <summary>
        /// Gets or sets the signal strength.
        /// </summary>
        public int SignalStrength { get; set; }

        /// <summary>
        /// Gets or sets the full position.
        /// </summary>
        public long FullPosition { get; set; }

        /// <summary>
        /// Gets an array of bytes.
        /// </summary>
        /// <returns>An array of bytes representation of the instance.</returns>
        public byte[] GetBytes()
        {
            byte[] bytes = new byte[Length];

            // Position is written as 6 bytes, a 47-bit value in bytes 0 to 5.
            Buffer.BlockCopy(LittleEndianMarshaler.GetBytes(FullPosition & 0x7FFF_FFFF_FFFF), 0, bytes, 0, 6);
            int offset = 6;

            foreach (XLPacketIncrement increment in m_increments)
            {
                // Each increment takes 5 bytes: a 13-bit trigger time with the kind from bit 13
                // up, then a 24-bit position. Ten increments fill bytes 6 to 55.
                Buffer.BlockCopy(LittleEndianMarshaler.GetBytes((UInt16)((UInt16)(increment.TriggerTime & 0x1FFF) | ((UInt16)increment.TriggerKind << 13))), 0, bytes, offset, 2);
                Buffer.BlockCopy(LittleEndianMarshaler.GetBytes(increment.Position & 0xFF_FFFF), 0, bytes, offset + 2, 3);
                offset += 5;
            }

            // The 32-bit status goes in bytes 56 to 59, least significant byte first, and signal
            // strength in byte 60; bytes 61 to 63 stay zero.
            bytes[56] = (byte)((int)LaserStatus & 0xFF);
            bytes[57] = (byte)(((int)LaserStatus & 0xFF00) >> 8);
            bytes[58] = (byte)(((int)LaserStatus & 0xFF_0000) >> 16);
            bytes[59] = (byte)(((int)LaserStatus & 0xFF00_0000) >> 24);
            bytes[60] = (byte)SignalStrength;
            return bytes;
        }

        /// <summary>
        /// Unpacks an array of bytes into a XL-80 packet.
        /// </summary>
        /// <param name="buffer">The array of bytes to read.</param>
        /// <param name="offset">The read offset.</param>
        /// <returns>The XL-80 packet.</returns>
        [SuppressMessage("Microsoft.Usage", "CA2233:OperationsShouldNotOverflow")]
        [SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods", MessageId = "0")]
        public static XL80Packet Unmarshal(byte[] buffer, int offset)
        {
            Guard.BufferArgumentInvalid(buffer, offset, Length);

            // Reads 8 bytes but keeps the low 47 bits; Guard checks the full 64-byte packet, so
            // this read never runs past it.
            long idealCounts = LittleEndianMarshaler.ToInt64(buffer, offset) & 0x7FFF_FFFF_FFFF;

            // Perform sign extension
            idealCounts <<= 17;
            // The shift pair copies bit 46 into the top bits; for example 0x7FFF_FFFF_FFFF becomes
            // -1.
            idealCounts >>= 17;

            XLLaserStatus status = (XLLaserStatus)buffer[offset + 56];
            status |= (XLLaserStatus)(buffer[offset + 57] << 8);
            status |= (XLLaserStatus)(buffer[offset + 58] << 16);
            status |= (XLLaserStatus)(buffer[offset + 59] << 24);

            int signalStrength = buffer[offset + 60];

            XL80Packet result = new XL80Packet()
            {
                FullPosition = idealCounts,
                SignalStrength = signalStrength,
                LaserStatus = status,
            };

            offset += 6;

            for (int i = 0; i < result.m_increments.Length; i++)
            {
                UInt16 triggerData = BitConverter.ToUInt16(buffer, offset);
                // Only bits 13 and 14 are read for the kind; bit 15 is ignored.
                XLTriggerKind triggerKind = (XLTriggerKind)((triggerData & 0x6000) >> 13);
                int triggerTime = triggerData & 0x1FFF;

                // Reads 4 bytes and keeps 3; for the last increment the fourth byte is the status
                // byte at 56, which the mask discards.
                int d = LittleEndianMarshaler.ToInt32(buffer, offset + 2) & 0xFF_FFFF;

                // Perform sign extension
                d <<= 8;
                // The shift pair sign-extends the 24-bit value; for example 0xFF_FFFF becomes -1.
                d >>= 8;

                // Increments are structs, so they are assigned in place through the array element.
                result.m_increments[i].Position = d;
                result.m_increments[i].TriggerKind = triggerKind;
                result.m_increments[i].TriggerTime = triggerTime;
                offset += 5;
            }

            return result;
        }

        /// <summary>
        /// Array of increment data in this packet.
        /// </summary>
        private XLPacketIncrement[] m_increments = new XLPacketIncrement[NumberOfFrames];
    }
}
