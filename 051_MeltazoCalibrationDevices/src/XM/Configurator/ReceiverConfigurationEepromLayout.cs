using System;
using System.IO;
using System.Text;
using Meltazo.IO;

namespace Meltazo.Calibration.Devices.XM.Configurator
{
    /// <summary>
    /// Represents the layout of data within the EEPROM.
    /// </summary>
    /// <remarks>
    /// The EEPROM is 512 bytes in size. The layout is as follows.
    /// 
    /// |Size  |Data                     |
    /// |------|-------------------------|
    /// |2     |Size of configuration    |
    /// |508   |Configuration in UTF-8   |
    /// |2     |Fletcher 16 checksum     |
    /// |------|-------------------------|
    /// 
    /// The checksum is calculated on the configuration only.
    /// </remarks>
    public sealed class ReceiverConfigurationEepromLayout
    {
        /// <summary>
        /// Fixed image size; 2 bytes of length prefix plus 2 bytes of checksum leave at most 508
        /// bytes for the configuration.
        /// </summary>
        private const int MaximumEepromSize = 512;

        private ReceiverConfigurationEepromLayout()
        {
        }

        /// <summary>
        /// Gets the bytes representing the EEPROM. This is the data from the configuration plus the
        /// required layout.
        /// </summary>
        public static byte[] GetBytes(Stream stream)
        {
            if (stream == null)
            {
                throw new ArgumentNullException(nameof(stream));
            }

            // Only stream.Length is checked, so the stream is expected to sit at its start; bytes
            // before the position are not read.
            var streamLength = (int)stream.Length;
            if (streamLength > MaximumEepromSize - 4)
            {
                throw new ArgumentException("config too large for eeprom size", nameof(stream));
            }

            // Bytes between the end of the content and the checksum stay zero, so the image is
            // always exactly 512 bytes.
            var buffer = new byte[MaximumEepromSize];
            AddLengthToStartOfLayout(streamLength, buffer);

            // leaveOpen is true so the caller's stream survives disposing the reader.
            using (var reader = new BinaryReader(stream, Encoding.UTF8, true))
            {
                var content = reader.ReadBytes(streamLength);
                AddJsonContentToLayout(content, buffer);
                AddChecksumToEndOfLayout(content, buffer);
            }

            return buffer;
        }

        private static void AddChecksumToEndOfLayout(byte[] content, byte[] buffer)
        {
            // The checksum covers the content only, not the length prefix, and is written in
            // machine byte order into the last two bytes.
            Buffer.BlockCopy(BitConverter.GetBytes(VerificationAlgorithms.Fletcher16Algorithm(content, 0, content.Length)), 0, buffer, buffer.Length - 2, 2);
        }

        private static void AddJsonContentToLayout(byte[] content, byte[] buffer)
        {
            Buffer.BlockCopy(content, 0, buffer, 2, content.Length);
        }

        private static void AddLengthToStartOfLayout(int length, byte[] buffer)
        {
            // Length fits a ushort because it was capped at 508 above; e.g. 300 becomes bytes 0x2C
            // 0x01 on little-endian hosts.
            var bytesOfLength = BitConverter.GetBytes((ushort)length);
            Buffer.BlockCopy(bytesOfLength, 0, buffer, 0, bytesOfLength.Length);
        }
    }
}
