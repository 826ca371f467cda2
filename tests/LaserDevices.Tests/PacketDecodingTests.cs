/*
 * Tests decoding raw laser packets into typed fields. XL80 and XL30 packets go through their
 * static Unmarshal; launch and receiver packets go through decoders that take a little-endian
 * marshaler and a start offset. The older generation's decoder keeps state between Decode calls
 * and checks the tag order and sync byte of each packet against the one before. Each test fills a
 * zeroed array only at the offsets under test and checks the decoded values. The last test checks
 * that buffers too short for a packet at the given offset throw argument exceptions.
 */
using System;
using Meltazo.Calibration.Devices.XL;
using Meltazo.Calibration.Devices.XM;
using Meltazo.IO;
using Xunit;
using OldXL = Meltazo.Calibration.XLLaserSystem.Laser;

namespace LaserDevices.Tests
{
    public class PacketDecodingTests
    {
        /// <summary>
        /// Shared by the tests; the launch and receiver decoders take it as their first argument.
        /// </summary>
        private static readonly IEndianMarshaler Le = LittleEndianMarshaler.CreateInstance();

        [Fact]
        public void XL80PacketGivesSignExtendedPositionIncrementsAndStatus()
        {
            // The array is exactly one packet long and starts as all zeros, so only the bytes
            // written below can decode to non-zero values.
            var bytes = new byte[XL80Packet.Length];
            // Together with bytes 1 to 5 set to 0xFF, the low-order-first bytes are all ones
            // except bit 0. The decoder must sign-extend this for FullPosition to come out as -2.
            bytes[0] = 0xFE; // 47-bit -2
            for (int i = 1; i < 6; i++) bytes[i] = 0xFF;
            bytes[6] = 0x05; bytes[7] = 0x40;            // increment 0: time 5, kind 2
            // Three 0xFF bytes are expected to give -1, so this increment position is
            // sign-extended from three bytes.
            bytes[8] = 0xFF; bytes[9] = 0xFF; bytes[10] = 0xFF; // position -1
            bytes[13] = 3;                               // increment 1: position 3
            bytes[56] = 0x00; bytes[57] = 0x1C;          // laser state Stable
            // A value of 200 is above 127, so the assert only passes if the signal byte is read as
            // unsigned.
            bytes[60] = 200;

            var packet = XL80Packet.Unmarshal(bytes, 0);

            Assert.Equal(-2, packet.FullPosition);
            Assert.Equal(-1, packet.Increments[0].Position);
            Assert.Equal((XLTriggerKind)2, packet.Increments[0].TriggerKind);
            Assert.Equal(5, packet.Increments[0].TriggerTime);
            Assert.Equal(3, packet.Increments[1].Position);
            Assert.Equal(XLLaserState.Stable, packet.LaserState);
            Assert.Equal(200, packet.SignalStrength);
        }

        [Fact]
        public void XL30PacketGivesPositionStatusAndSignal()
        {
            var bytes = new byte[XL30Packet.Length];
            // Low byte first: 0x2710 is 10000.
            bytes[0] = 0x10; bytes[1] = 0x27;            // 10000
            // Byte 57 is the high byte of the status word that starts at 56, so 0x02 here is
            // 0x0200.
            bytes[57] = 0x02;                            // BeamLoss (bit 9)
            bytes[60] = 17;

            var packet = XL30Packet.Unmarshal(bytes, 0);

            Assert.Equal(10000, packet.FullPosition);
            Assert.Equal(XLLaserStatus.BeamLoss, packet.LaserStatus);
            Assert.Equal(17, packet.SignalStrength);
        }

        [Fact]
        public void LaunchPacketFieldsComeFromTheirOffsets()
        {
            // The buffer is two bytes longer than the packet so decoding can start at offset 2.
            // Each write at 2 + k targets field offset k.
            var bytes = new byte[LaunchPacket.SizeOf + 2];
            bytes[2] = 0x34; bytes[3] = 0x12;            // AngleA at 0
            // Four 0xFF bytes must give -1, so CountA is read as a signed 32-bit value.
            bytes[2 + 4] = 0xFF; bytes[2 + 5] = 0xFF; bytes[2 + 6] = 0xFF; bytes[2 + 7] = 0xFF; // CountA -1
            bytes[2 + 20] = 7;                           // CountC
            // Low byte first: 0x0C80 is 3200.
            bytes[2 + 24] = 0x80; bytes[2 + 25] = 0x0C;  // temperature 3200
            bytes[2 + 26] = 9;                           // sync count
            bytes[2 + 28] = 0x04;                        // BeamBreak

            var packet = LaunchPacketDecoder.Deserialize(Le, bytes, 2);

            Assert.Equal(0x1234, packet.AngleA);
            Assert.Equal(-1, packet.CountA);
            Assert.Equal(7, packet.CountC);
            Assert.Equal(3200, packet.Temperature);
            Assert.Equal(9, packet.SyncCount);
            Assert.Equal(LaunchStatus.LaunchBeamBreak, packet.Status);
        }

        [Fact]
        public void ReceiverPacketFlagsLowBatteryAndNotAvailable()
        {
            var bytes = new byte[ReceiverPacket.SizeOf];
            bytes[0] = 0xFE; bytes[1] = 0xFF;            // X1 -2
            bytes[12] = 10;                              // roll
            // The battery status sits in bit 5 and above, with level 3 in the low bits. The
            // decoder splits this one byte into BatteryLevel 3 and the ReceiverBatteryLow flag.
            bytes[16] = (byte)(((int)BatteryStatus.BatteryLow << 5) | 3);
            bytes[20] = 4;                               // sync count

            var packet = ReceiverPacketDecoder.Deserialize(Le, bytes, 0);
            Assert.Equal(-2, packet.X1);
            Assert.Equal(10, packet.Roll);
            Assert.Equal(3, packet.BatteryLevel);
            Assert.Equal(4, packet.SyncCount);
            Assert.True(packet.Status.HasFlag(ReceiverStatus.ReceiverBatteryLow));

            bytes[24] = 0x01;                            // status bit 16: NotAvailable
            // With NotAvailable set, the decoder returns the shared NotAvailablePacket instance
            // instead of the decoded fields, which is why Assert.Same is used.
            Assert.Same(ReceiverPacket.NotAvailablePacket, ReceiverPacketDecoder.Deserialize(Le, bytes, 0));
        }

        /// <summary>
        /// Builds a 64-byte old-generation XL30 packet. The count is in BitConverter's byte order
        /// at 0, the signal at 60, the tag at 61, the tag's bitwise complement at 62 and the sync
        /// byte at 63.
        /// </summary>
        private static byte[] OldXL30Packet(long count, byte tag, byte sync, byte signal)
        {
            var bytes = new byte[64];
            BitConverter.GetBytes(count).CopyTo(bytes, 0);
            BitConverter.GetBytes(0x1C42).CopyTo(bytes, 56); // stable, production stream, 3 kHz filter
            bytes[60] = signal;
            bytes[61] = tag;
            // The decoder compares this byte with the tag and reports TagMatchingError when they
            // differ, as the last case below shows.
            bytes[62] = (byte)~tag;
            bytes[63] = sync;
            return bytes;
        }

        [Fact]
        public void OldGenerationDecoderChecksTagsAndSyncOfEachPacket()
        {
            // The same decoder instance is used for every packet below, because the sequence
            // checks compare each packet with the previous one.
            var decoder = OldXL.XLPacketDecoderFactory.CreateXL30Decoder();
            decoder.Decode(OldXL30Packet(0x1234, 7, 0x55, 255), 0);
            Assert.True(decoder.LoadNextFrame());
            Assert.Equal(OldXL.XLDecodeErrors.None, decoder.DecodeErrors);
            // The count written was 0x1234; the decoded FullCount has its low eight bits cleared.
            Assert.Equal(0x1200, decoder.CurrentFrame.FullCount);
            Assert.Equal(141, decoder.CurrentFrame.SignalStrength);

            // Tag 8 follows 7 and sync 0xAA follows 0x55, so no error is reported.
            decoder.Decode(OldXL30Packet(0, 8, 0xAA, 0), 0);
            Assert.Equal(OldXL.XLDecodeErrors.None, decoder.DecodeErrors);
            // Tag 10 skips 9, which gives TagSequenceError; sync 0x55 after 0xAA is still
            // accepted.
            decoder.Decode(OldXL30Packet(0, 10, 0x55, 0), 0);
            Assert.Equal(OldXL.XLDecodeErrors.TagSequenceError, decoder.DecodeErrors);
            // Tag 11 follows 10, so there is no sequence error. Zeroing the complement byte gives
            // TagMatchingError, and sync 0x11 gives SyncError.
            var corrupt = OldXL30Packet(0, 11, 0x11, 0);
            corrupt[62] = 0;
            decoder.Decode(corrupt, 0);
            Assert.Equal(OldXL.XLDecodeErrors.TagMatchingError | OldXL.XLDecodeErrors.SyncError, decoder.DecodeErrors);
        }

        [Fact]
        public void ShortPacketsAreRefused()
        {
            // A buffer exactly SizeOf long, read from offset 1, is one byte short.
            Assert.Throws<ArgumentOutOfRangeException>(() => LaunchPacketDecoder.Deserialize(Le, new byte[LaunchPacket.SizeOf], 1));
            Assert.Throws<ArgumentOutOfRangeException>(() => ReceiverPacketDecoder.Deserialize(Le, new byte[ReceiverPacket.SizeOf - 1], 0));
            // Offset 8 into a buffer of exactly one packet runs past the end. ThrowsAny accepts
            // any ArgumentException subtype.
            Assert.ThrowsAny<ArgumentException>(() => XL80Packet.Unmarshal(new byte[XL80Packet.Length], 8));
            // 63 bytes is one short of the 64 the old decoder needs.
            Assert.Throws<ArgumentException>(() => OldXL.XLPacketDecoderFactory.CreateXL30Decoder().Decode(new byte[63], 0));
        }
    }
}
