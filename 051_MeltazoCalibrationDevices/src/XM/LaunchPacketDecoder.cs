using Meltazo.IO;
using System;
using System.Diagnostics.CodeAnalysis;

namespace Meltazo.Calibration.Devices.XM
{
	/// <summary>
	/// A helper class for decoding <see cref="LaunchPacket"/> instances.
	/// </summary>
	public static class LaunchPacketDecoder
	{
		/// <summary>
		/// Deserializes a byte array into a LaunchPacket instance.
		/// </summary>
		/// <remarks>
		/// Supports unaligned reads.
		/// </remarks>
		/// <param name="endianMarshaler">Endian marshaler.</param>
		/// <param name="buffer">The buffer to read from.</param>
		/// <param name="offset">The offset from which read should begin.</param>
		/// <returns>Computed LaunchPacket.</returns>
		[SuppressMessage("Microsoft.Usage", "CA2233:OperationsShouldNotOverflow")]
		[SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods")]
		public static LaunchPacket Deserialize(IEndianMarshaler endianMarshaler, byte[] buffer, int offset)
		{
			// Offsets below follow a fixed 30-byte layout: three groups of angle (2), magnitude
			// (2) and count (4), then temperature, sync count and status at 24, 26 and 28.
			Guard.ArgumentNotNull(endianMarshaler, "endianMarshaler");
			Guard.ArgumentNotNull(buffer, "buffer");
			// Only the upper end is checked; a negative offset passes this test and is left to the
			// marshaler's own reads.
			if (offset + LaunchPacket.SizeOf > buffer.Length)
				throw new ArgumentOutOfRangeException("offset", "offset out of range");

			// Temperature sits before SyncCount on the wire, though the properties are declared in
			// the other order.
			return new LaunchPacket
			{
				AngleA = endianMarshaler.ToUInt16(buffer, offset + 0),
				MagnitudeA = endianMarshaler.ToUInt16(buffer, offset + 2),
				CountA = endianMarshaler.ToInt32(buffer, offset + 4),
				AngleB = endianMarshaler.ToUInt16(buffer, offset + 8),
				MagnitudeB = endianMarshaler.ToUInt16(buffer, offset + 10),
				CountB = endianMarshaler.ToInt32(buffer, offset + 12),
				AngleC = endianMarshaler.ToUInt16(buffer, offset + 16),
				MagnitudeC = endianMarshaler.ToUInt16(buffer, offset + 18),
				CountC = endianMarshaler.ToInt32(buffer, offset + 20),
				Temperature = endianMarshaler.ToInt16(buffer, offset + 24),
				SyncCount = endianMarshaler.ToUInt16(buffer, offset + 26),
				Status = (LaunchStatus)endianMarshaler.ToUInt16(buffer, offset + 28),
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
		public static byte[] Serialize(IEndianMarshaler endianMarshaler, LaunchPacket packet)
		{
			Guard.ArgumentNotNull(endianMarshaler, "endianMarshaler");
			Guard.ArgumentNotNull(packet, "packet");
			// The size matches LaunchPacket.SizeOf, and every field offset must stay the same as
			// in Deserialize so the two round-trip.
			byte[] buffer = new byte[LaunchPacket.SizeOf];
			Buffer.BlockCopy(endianMarshaler.GetBytes(packet.AngleA), 0, buffer, 0, 2);
			Buffer.BlockCopy(endianMarshaler.GetBytes(packet.MagnitudeA), 0, buffer, 2, 2);
			Buffer.BlockCopy(endianMarshaler.GetBytes(packet.CountA), 0, buffer, 4, 4);
			Buffer.BlockCopy(endianMarshaler.GetBytes(packet.AngleB), 0, buffer, 8, 2);
			Buffer.BlockCopy(endianMarshaler.GetBytes(packet.MagnitudeB), 0, buffer, 10, 2);
			Buffer.BlockCopy(endianMarshaler.GetBytes(packet.CountB), 0, buffer, 12, 4);
			Buffer.BlockCopy(endianMarshaler.GetBytes(packet.AngleC), 0, buffer, 16, 2);
			Buffer.BlockCopy(endianMarshaler.GetBytes(packet.MagnitudeC), 0, buffer, 18, 2);
			Buffer.BlockCopy(endianMarshaler.GetBytes(packet.CountC), 0, buffer, 20, 4);
			Buffer.BlockCopy(endianMarshaler.GetBytes(packet.Temperature), 0, buffer, 24, 2);
			Buffer.BlockCopy(endianMarshaler.GetBytes(packet.SyncCount), 0, buffer, 26, 2);
			// Status is cut to 16 bits; LaunchStatus flags above bit 15 would be lost.
			Buffer.BlockCopy(endianMarshaler.GetBytes((ushort)packet.Status), 0, buffer, 28, 2);
			return buffer;
		}
	}
}
