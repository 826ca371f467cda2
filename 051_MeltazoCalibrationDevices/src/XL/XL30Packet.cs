/*
 * Models the 64-byte data packet that carries one frame. Bytes 0–5 hold a 47-bit signed position,
 * bytes 56–59 a 32-bit status word and byte 60 the signal strength. GetBytes builds such a buffer
 * from the properties, and Unmarshal reads one back from an offset in a larger buffer; all other
 * bytes are zero on write and ignored on read. LaserState has no storage of its own and reads and
 * writes bits 10–12 of LaserStatus.
 */
using Meltazo.Calibration.Laser;
using Meltazo.IO;
using System.Diagnostics.CodeAnalysis;

namespace Meltazo.Calibration.Devices.XL
{
    public class XL30Packet
    {
        /// <summary>
        /// Length of a XL30 packet.
        /// </summary>
        public const int Length = 64;

        /// <summary>
        /// Number of frames in a packet. XL-30 scheme represents one frame per packet.
        /// </summary>
        public const int NumberOfFrames = 1;

        public XL30Packet()
        {
        }

        public XLLaserState LaserState
        {
            get { return (XLLaserState)(((int)LaserStatus & 0x1C00) >> 10); }
            // Clears bits 10–12 and ORs in the new state, leaving the other status bits alone;
            // e.g. status 0x0C05 with state 2 becomes 0x0805. The state must be 0–7 to stay inside
            // the field.
            set
            {
                var state = (int)value;
                var removeMask = ~0x1C00;
                var laserStatus = (int)LaserStatus & removeMask;
                laserStatus |= state << 10;
                LaserStatus = (XLLaserStatus)laserStatus;
            }
        }

        public XLLaserStatus LaserStatus { get; set; }

        public int SignalStrength { get; set; }

        public long FullPosition { get; set; } //48 bits wide on the real message

        public byte[] GetBytes()
        {
            var buffer = new byte[Length];

            // copy only the bottom 47 bits of the full position
            var encodedFullPosition = FullPosition & 0x00007FFFFFFFFFFF;
            // Negative positions fit through the mask: -1 is written as 0x7FFFFFFFFFFF, which
            // Unmarshal sign-extends back to -1.
            var positionBytes = LittleEndianMarshaler.GetBytes(encodedFullPosition);
            System.Buffer.BlockCopy(positionBytes, 0, buffer, 0, 6);

            // Status is written low byte first, and SignalStrength keeps only its low 8 bits.
            buffer[56] = (byte)((int)LaserStatus & 0xFF);
            buffer[56 + 1] = (byte)(((int)LaserStatus & 0x0000FF00) >> 8);
            buffer[56 + 2] = (byte)(((int)LaserStatus & 0x00FF0000) >> 16);
            buffer[56 + 3] = (byte)(((int)LaserStatus & 0xFF000000) >> 24);
            buffer[56 + 4] = (byte)SignalStrength;

            return buffer;
        }

        [SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods", MessageId = "0")]
        [SuppressMessage("Microsoft.Usage", "CA2233:OperationsShouldNotOverflow", MessageId = "offset+56", Justification = "offset+StructLength verified to be safe by ArgumentInvalid method.")]
        [SuppressMessage("Microsoft.Usage", "CA2233:OperationsShouldNotOverflow", MessageId = "offset+57", Justification = "offset+StructLength verified to be safe by ArgumentInvalid method.")]
        [SuppressMessage("Microsoft.Usage", "CA2233:OperationsShouldNotOverflow", MessageId = "offset+58", Justification = "offset+StructLength verified to be safe by ArgumentInvalid method.")]
        [SuppressMessage("Microsoft.Usage", "CA2233:OperationsShouldNotOverflow", MessageId = "offset+59", Justification = "offset+StructLength verified to be safe by ArgumentInvalid method.")]
        [SuppressMessage("Microsoft.Usage", "CA2233:OperationsShouldNotOverflow", MessageId = "offset+60", Justification = "offset+StructLength verified to be safe by ArgumentInvalid method.")]
        public static XL30Packet Unmarshal(byte[] buffer, int offset)
        {
            Guard.BufferArgumentInvalid(buffer, offset, Length);

            // Eight bytes are read but the mask keeps 47 bits. Shifting left and then
            // arithmetically right by 17 copies bit 46 into the upper bits, so the field reads as
            // signed, from -2^46 to 2^46-1; e.g. 0x400000000000 becomes -70368744177664.
            var fullPosition = LittleEndianMarshaler.ToInt64(buffer, offset) & 0x00007FFFFFFFFFFF;
            fullPosition <<= 17;
            fullPosition >>= 17;
            var status = (XLLaserStatus)buffer[offset + 56];
            status = (XLLaserStatus)(((int)status) | (buffer[offset + 57] << 8));
            status = (XLLaserStatus)(((int)status) | (buffer[offset + 58] << 16));
            status = (XLLaserStatus)(((int)status) | (buffer[offset + 59] << 24));
            int strength = buffer[offset + 60];

            return new XL30Packet
            {
                FullPosition = fullPosition,
                SignalStrength = strength,
                LaserStatus = status
            };
        }
    }
}
