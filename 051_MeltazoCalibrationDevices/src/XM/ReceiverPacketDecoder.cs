/*
 * Converts between the 26-byte receiver layout and ReceiverPacket by reading and writing each
 * field at a fixed offset through the given endian marshaler. Deserialize first builds the 32-bit
 * status from two 16-bit words. If that status carries the not-available flag, it returns the
 * shared NotAvailablePacket instead of a decoded packet. A low or missing battery also adds
 * BatteryLow to the status. Byte 16 packs the battery level into its low five bits and the battery
 * status into its top three, and Serialize packs them back the same way.
 */
using Meltazo.IO;
using System;
using System.Diagnostics.CodeAnalysis;

namespace Meltazo.Calibration.Devices.XM
{
	/// <summary>
	/// A helper class for decoding <see cref="ReceiverPacket"/> instances.
	/// </summary>
	public static class ReceiverPacketDecoder
	{
		#region private members

		/// <summary>
		/// The low five bits of byte 16 hold the battery level, so it ranges from 0 to 31.
		/// </summary>
		private const byte BatteryLevelBitmask = 0x1F;
		/// <summary>
		/// The top three bits of byte 16 hold the battery status, which is shifted down by 5 when
		/// read.
		/// </summary>
		private const byte BatteryStatusBitmask = 0xE0;

		#endregion

		/// <summary>
		/// Deserializes a byte array into a ReceiverPacket instance.
		/// </summary>
		/// <remarks>
		/// Supports unaligned reads.
		/// </remarks>
		/// <param name="endianMarshaler">Endian marshaler.</param>
		/// <param name="buffer">The buffer to read from.</param>
		/// <param name="offset">The offset from which read should begin.</param>
		/// <returns>Computed ReceiverPacket.</returns>
		[SuppressMessage("Microsoft.Usage", "CA2233:OperationsShouldNotOverflow")]
		[SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods")]
		public static ReceiverPacket Deserialize(IEndianMarshaler endianMarshaler, byte[] buffer, int offset)
		{
			Guard.ArgumentNotNull(endianMarshaler, "endianMarshaler");
			Guard.ArgumentNotNull(buffer, "buffer");
			// Rejects a buffer too short to hold a whole packet from offset; for example, offset
			// 10 needs at least 36 bytes.
			if (offset + ReceiverPacket.SizeOf > buffer.Length)
				throw new ArgumentOutOfRangeException("offset", "offset out of range");

			// The status is stored as two 16-bit words, the low word at 22 and the high word at
			// 24, and each is converted separately.
			var low16 = endianMarshaler.ToUInt16(buffer, offset + 22);
			var high16 = endianMarshaler.ToUInt16(buffer, offset + 24);
			// For example, a low word of 0x0001 and a high word of 0x0002 give 0x00020001.
			ReceiverStatus status = (ReceiverStatus)(((uint)high16 << 16) | low16);

			// Returns the single static instance without reading any other field; its SyncCount is
			// the reserved 0xFFFF.
			if (status.HasFlag(ReceiverStatus.NotAvailable))
				return ReceiverPacket.NotAvailablePacket;

			// For example, byte 0xA5 gives a status of (0xA5 & 0xE0) >> 5 = 5 and a level of 0xA5
			// & 0x1F = 5.
			BatteryStatus batteryStatus = (BatteryStatus)((buffer[offset + 16] & BatteryStatusBitmask) >> 5);
			if (batteryStatus.HasFlag(BatteryStatus.BatteryLow) || batteryStatus.HasFlag(BatteryStatus.NoBattery))
			{
				// Folds the battery condition into Status so that callers who check only the flags
				// see it, while BatteryStatus keeps the raw three-bit value.
				status |= ReceiverStatus.BatteryLow;
			}

			return new ReceiverPacket
			{
				X1 = endianMarshaler.ToInt16(buffer, offset + 0),
				X2 = endianMarshaler.ToInt16(buffer, offset + 2),
				Y1 = endianMarshaler.ToInt16(buffer, offset + 4),
				Y2 = endianMarshaler.ToInt16(buffer, offset + 6),
				I1 = endianMarshaler.ToUInt16(buffer, offset + 8),
				I2 = endianMarshaler.ToUInt16(buffer, offset + 10),
				Roll = endianMarshaler.ToInt16(buffer, offset + 12),
				IPreGain = endianMarshaler.ToUInt16(buffer, offset + 14),
				BatteryLevel = (byte)(buffer[offset + 16] & BatteryLevelBitmask),
				BatteryStatus = batteryStatus,
				Scaler = (sbyte)buffer[offset + 17],
				Temperature = endianMarshaler.ToInt16(buffer, offset + 18),
				SyncCount = endianMarshaler.ToUInt16(buffer, offset + 20),
				Status = status,
			};
		}

		/// <summary>
		/// Serializes the packet to a byte array. Supports unaligned reads.
		/// </summary>
		/// <remarks>
		/// Note that this code is used for testing where it is generally useful.
		/// </remarks>
		/// <param name="endianMarshaler">Endian marshaler.</param>
		/// <param name="packet">Packet to be serialized.</param>
		/// <returns>Serialized packet.</returns>
		[SuppressMessage("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")]
		[SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods")]
		public static byte[] Serialize(IEndianMarshaler endianMarshaler, ReceiverPacket packet)
		{
			Guard.ArgumentNotNull(endianMarshaler, "endianMarshaler");
			Guard.ArgumentNotNull(packet, "packet");
			// The buffer starts zero-filled, so any byte not written below stays 0.
			byte[] buffer = new byte[ReceiverPacket.SizeOf];
			Buffer.BlockCopy(endianMarshaler.GetBytes(packet.X1), 0, buffer, 0, 2);
			Buffer.BlockCopy(endianMarshaler.GetBytes(packet.X2), 0, buffer, 2, 2);
			Buffer.BlockCopy(endianMarshaler.GetBytes(packet.Y1), 0, buffer, 4, 2);
			Buffer.BlockCopy(endianMarshaler.GetBytes(packet.Y2), 0, buffer, 6, 2);
			Buffer.BlockCopy(endianMarshaler.GetBytes(packet.I1), 0, buffer, 8, 2);
			Buffer.BlockCopy(endianMarshaler.GetBytes(packet.I2), 0, buffer, 10, 2);
			Buffer.BlockCopy(endianMarshaler.GetBytes(packet.Roll), 0, buffer, 12, 2);
			Buffer.BlockCopy(endianMarshaler.GetBytes(packet.IPreGain), 0, buffer, 14, 2);
			// Puts the status above the five level bits, the reverse of the decode masks; a level
			// of 5 and a status of 5 give 0xA5.
			int data = (packet.BatteryLevel | (((int)packet.BatteryStatus) << 5));
			Buffer.BlockCopy(endianMarshaler.GetBytes((Int16)(byte)data), 0, buffer, 16, 1);
			Buffer.BlockCopy(endianMarshaler.GetBytes((Int16)packet.Scaler), 0, buffer, 17, 1);
			Buffer.BlockCopy(endianMarshaler.GetBytes(packet.Temperature), 0, buffer, 18, 2);
			Buffer.BlockCopy(endianMarshaler.GetBytes(packet.SyncCount), 0, buffer, 20, 2);
			// Writes the status as a single 32-bit value across offsets 22 to 25.
			Buffer.BlockCopy(endianMarshaler.GetBytes((uint)packet.Status), 0, buffer, 22, 4);
			return buffer;
		}
	}
}
