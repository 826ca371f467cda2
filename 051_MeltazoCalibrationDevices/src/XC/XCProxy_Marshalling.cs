/*
 * Decodes fixed-layout sensor packets from a byte buffer into update objects. Each Unmarshal reads
 * fields at set distances from a caller-given offset, using little-endian helpers for multi-byte
 * values. The RCU layout is: port status at 5, firmware version at 6, a 24-bit network address at
 * 8, the status byte at 11, offset at 12, calibration date at 14 and reading at 18. The humidity
 * layout reuses positions 5, 12 and 18 for port status, air temperature and humidity.
 */
using System;
using System.Diagnostics.CodeAnalysis;
using Meltazo.IO;

namespace Meltazo.Calibration.Devices.XC
{
    /// <summary>
    /// Raw fields of a humidity packet, decoded by HumiditySensorUpdateMarshaler.
    /// </summary>
    public class HumiditySensorUpdate
    {
        public XCPortStatus PortStatus { get; set; }

        public int RawHumidity { get; set; }
        public int RawAirTemperature { get; set; }
    }

    /// <summary>
    /// Raw fields of one RCU sensor packet, decoded by RcuSensorUpdateMarshaler and read by
    /// RcuSensor.Update.
    /// </summary>
    public class RcuSensorUpdate
    {
        public XCPortStatus PortStatus { get; set; }

        public int SensorStatus { get; set; }

        public int SensorOffset { get; set; }

        public int SensorReading { get; set; }

        public ushort SensorFirmwareVersion { get; set; }

        public int SensorCalibrationDate { get; set; }

        public int SensorNetworkAddress { get; set; }

        /// <summary>
        /// Bit 2 (0x04) of the status byte marks the reading as out of range.
        /// </summary>
        public bool IsSensorOutOfRange => (SensorStatus & 0x04) != 0;
    }

    public static class RcuSensorUpdateMarshaler
    {
        [SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods", MessageId = "0")]
        [SuppressMessage("Microsoft.Usage", "CA2233:OperationsShouldNotOverflow", MessageId = "8+offset")]
        [SuppressMessage("Microsoft.Usage", "CA2233:OperationsShouldNotOverflow", MessageId = "6+offset")]
        [SuppressMessage("Microsoft.Usage", "CA2233:OperationsShouldNotOverflow", MessageId = "14+offset")]
        [SuppressMessage("Microsoft.Usage", "CA2233:OperationsShouldNotOverflow", MessageId = "18+offset")]
        [SuppressMessage("Microsoft.Usage", "CA2233:OperationsShouldNotOverflow", MessageId = "12+offset")]
        [SuppressMessage("Microsoft.Usage", "CA2233:OperationsShouldNotOverflow", MessageId = "11+offset")]
        [SuppressMessage("Microsoft.Usage", "CA2233:OperationsShouldNotOverflow", MessageId = "5+offset")]
        public static RcuSensorUpdate Unmarshal(byte[] buffer, int offset)
        {
            // The furthest read ends at offset + 19, which is the 20 bytes passed to the guard.
            Guard.BufferArgumentInvalid(buffer, offset, 20);

            return new RcuSensorUpdate
            {
                SensorFirmwareVersion = LittleEndianMarshaler.ToUInt16(buffer, 6 + offset),
                PortStatus = (XCPortStatus)buffer[5 + offset],
                SensorNetworkAddress = ToInt24(buffer, 8 + offset),
                SensorStatus = buffer[11 + offset],
                SensorOffset = LittleEndianMarshaler.ToInt16(buffer, 12 + offset),
                SensorCalibrationDate = LittleEndianMarshaler.ToInt32(buffer, 14 + offset),
                SensorReading = LittleEndianMarshaler.ToInt16(buffer, 18 + offset)
            };
        }

        /// <summary>
        /// Assembles three little-endian bytes with no sign extension. Example: bytes 0x01 0x02
        /// 0x03 give 0x030201.
        /// </summary>
        private static int ToInt24(byte[] value, int startIndex)
        {
            if (value == null)
            {
                throw new ArgumentNullException(nameof(value));
            }

            if (startIndex < 0)
            {
                throw new ArgumentOutOfRangeException(nameof(startIndex));
            }

            if (startIndex >= value.Length)
            {
                throw new ArgumentOutOfRangeException(nameof(startIndex));
            }

            // This check requires four bytes to remain from startIndex, although only three are
            // read.
            if (startIndex > value.Length - 4)
            {
                throw new ArgumentException("length");
            }

            return value[startIndex] | (value[startIndex + 1] << 8) | (value[startIndex + 2] << 16);
        }
    }

    public static class HumiditySensorUpdateMarshaler
    {
        [SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods", MessageId = "0")]
        [SuppressMessage("Microsoft.Usage", "CA2233:OperationsShouldNotOverflow", MessageId = "18+offset")]
        [SuppressMessage("Microsoft.Usage", "CA2233:OperationsShouldNotOverflow", MessageId = "12+offset")]
        [SuppressMessage("Microsoft.Usage", "CA2233:OperationsShouldNotOverflow", MessageId = "5+offset")]
        public static HumiditySensorUpdate Unmarshal(byte[] buffer, int offset)
        {
            // The humidity reads reach offset + 19, which is within the 20 bytes given to the
            // guard.
            Guard.BufferArgumentInvalid(buffer, offset, 20);

            return new HumiditySensorUpdate
            {
                PortStatus = (XCPortStatus)buffer[5 + offset],
                RawAirTemperature = LittleEndianMarshaler.ToInt16(buffer, 12 + offset),
                RawHumidity = LittleEndianMarshaler.ToInt16(buffer, 18 + offset)
            };
        }
    }
}
