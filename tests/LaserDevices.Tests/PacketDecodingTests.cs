using System;
using Meltazo.Calibration.Devices.XL;
using Meltazo.Calibration.Devices.XM;
using Meltazo.IO;
using Xunit;

namespace LaserDevices.Tests
{
    public class PacketDecodingTests
    {
        private static readonly IEndianMarshaler Le = LittleEndianMarshaler.CreateInstance();

        [Fact]
        public void XL80PacketGivesSignExtendedPositionIncrementsAndStatus()
        {
            var bytes = new byte[XL80Packet.Length];
            bytes[0] = 0xFE; // 47-bit -2
            for (int i = 1; i < 6; i++) bytes[i] = 0xFF;
            bytes[6] = 0x05; bytes[7] = 0x40;            // increment 0: time 5, kind 2
            bytes[8] = 0xFF; bytes[9] = 0xFF; bytes[10] = 0xFF; // position -1
            bytes[13] = 3;                               // increment 1: position 3
            bytes[56] = 0x00; bytes[57] = 0x1C;          // laser state Stable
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
            bytes[0] = 0x10; bytes[1] = 0x27;            // 10000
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
            var bytes = new byte[LaunchPacket.SizeOf + 2];
            bytes[2] = 0x34; bytes[3] = 0x12;            // AngleA at 0
            bytes[2 + 4] = 0xFF; bytes[2 + 5] = 0xFF; bytes[2 + 6] = 0xFF; bytes[2 + 7] = 0xFF; // CountA -1
            bytes[2 + 20] = 7;                           // CountC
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
            bytes[16] = (byte)(((int)BatteryStatus.BatteryLow << 5) | 3);
            bytes[20] = 4;                               // sync count

            var packet = ReceiverPacketDecoder.Deserialize(Le, bytes, 0);
            Assert.Equal(-2, packet.X1);
            Assert.Equal(10, packet.Roll);
            Assert.Equal(3, packet.BatteryLevel);
            Assert.Equal(4, packet.SyncCount);
            Assert.True(packet.Status.HasFlag(ReceiverStatus.ReceiverBatteryLow));

            bytes[24] = 0x01;                            // status bit 16: NotAvailable
            Assert.Same(ReceiverPacket.NotAvailablePacket, ReceiverPacketDecoder.Deserialize(Le, bytes, 0));
        }

        [Fact]
        public void ShortPacketsAreRefused()
        {
            Assert.Throws<ArgumentOutOfRangeException>(() => LaunchPacketDecoder.Deserialize(Le, new byte[LaunchPacket.SizeOf], 1));
            Assert.Throws<ArgumentOutOfRangeException>(() => ReceiverPacketDecoder.Deserialize(Le, new byte[ReceiverPacket.SizeOf - 1], 0));
            Assert.ThrowsAny<ArgumentException>(() => XL80Packet.Unmarshal(new byte[XL80Packet.Length], 8));
        }
    }
}
