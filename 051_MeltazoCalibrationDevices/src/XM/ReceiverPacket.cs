using System;
using System.Diagnostics.CodeAnalysis;

namespace Meltazo.Calibration.Devices.XM
{
	/// <summary>
	/// Represents a receiver packet.
	/// </summary>
	public class ReceiverPacket
	{
		/// <summary>
		/// Not-available packet.
		/// </summary>
		[SuppressMessage("Microsoft.Usage", "CA2211:NonConstantFieldsShouldNotBeVisible")]
		public static ReceiverPacket NotAvailablePacket = new ReceiverPacket { SyncCount = UnsynchronizedPacketSyncCount, Status = ReceiverStatus.NotAvailable };

		/// <summary>
		/// Packet sync count reserved for generated packets.
		/// </summary>
		public const ushort UnsynchronizedPacketSyncCount = 0xFFFF;

		/// <summary>
		/// Size of ReceiverPacket.
		/// </summary>
		public const int SizeOf = 26;

		/// <summary>
		/// Constructs a <see cref="ReceiverPacket"/> instance.
		/// </summary>
		public ReceiverPacket()
		{
		}

		/// <summary>
		/// Constructs a <see cref="ReceiverPacket"/> instance.
		/// </summary>
		/// <param name="packet">Packet to copy.</param>
		[SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods", MessageId = "0")]
		public ReceiverPacket(ReceiverPacket packet)
			: this()
		{
			// Copying goes through CopyTo, which must list every field, BatteryStatus included.
			Guard.ArgumentNotNull(packet, "packet");
			packet.CopyTo(this);
		}

		/// <summary>
		/// Gets or sets the straightness 1 lower axis.
		/// </summary>
		public short X1 { get; set; }

		/// <summary>
		/// Gets or sets the straightness 2 lower axis.
		/// </summary>
		public short X2 { get; set; }

		/// <summary>
		/// Gets or sets the straightness 1 upper axis.
		/// </summary>
		public short Y1 { get; set; }

		/// <summary>
		/// Gets or sets the straightness 2 upper axis.
		/// </summary>
		public short Y2 { get; set; }

		/// <summary>
		/// Gets or sets the retro sensor signal 1 (horizontal pitch).
		/// </summary>
		public ushort I1 { get; set; }

		/// <summary>
		/// Gets or sets the retro sensor signal 2 (vertical yaw).
		/// </summary>
		public ushort I2 { get; set; }

		/// <summary>
		/// Gets or sets the roll measurement.
		/// </summary>
		public short Roll { get; set; }

		/// <summary>
		/// Gets or sets the infrared pre-gain.
		/// </summary>
		public ushort IPreGain { get; set; }

		/// <summary>
		/// Gets or sets the battery percentage remaining.
		/// </summary>
		public byte BatteryLevel { get; set; }

		/// <summary>
		/// Gets or sets the scaler for line array signals, in powers of two.
		/// </summary>
		public sbyte Scaler { get; set; }

		/// <summary>
		/// Gets or sets the temperature of device, in 0.01 degrees.
		/// </summary>
		public short Temperature { get; set; }

		/// <summary>
		/// Gets or sets the synchronization count.
		/// </summary>
		public ushort SyncCount { get; set; }

		/// <summary>
		/// Gets the <see cref="ReceiverStatus"/> status flags.
		/// </summary>
		public ReceiverStatus Status { get; set; }

		/// <summary>
		/// Gets battery status from receiver status flags.
		/// </summary>
		public BatteryStatus BatteryStatus { get; set; }

		/// <summary>
		/// Returns the straightness scaled by the packet scaler.
		/// </summary>
		/// <param name="straightness">Straightness line array value.</param>
		/// <returns>Scaled straightness value.</returns>
		public double ScaleStraightness(short straightness)
		{
			// Scaler is a signed power of two, so a value of 3 gives straightness * 8 and -2 gives
			// straightness / 4.
			return straightness * Math.Pow(2, Scaler);
		}

		/// <summary>
		/// Copies all fields into another instance.
		/// </summary>
		/// <param name="packet">Destination.</param>
		[SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods", MessageId = "0")]
		public void CopyTo(ReceiverPacket packet)
		{
			Guard.ArgumentNotNull(packet, "packet");
			packet.X1 = X1;
			packet.X2 = X2;
			packet.Y1 = Y1;
			packet.Y2 = Y2;
			packet.I1 = I1;
			packet.I2 = I2;
			packet.Roll = Roll;
			packet.IPreGain = IPreGain;
			packet.BatteryLevel = BatteryLevel;
			packet.Scaler = Scaler;
			packet.Temperature = Temperature;
			packet.SyncCount = SyncCount;
			packet.Status = Status;
			// BatteryStatus is copied with the rest; Deserialize has already merged a low-battery
			// state into Status.
			packet.BatteryStatus = this.BatteryStatus;
		}
	}
}
