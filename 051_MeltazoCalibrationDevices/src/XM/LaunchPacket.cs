using System.Diagnostics.CodeAnalysis;

namespace Meltazo.Calibration.Devices.XM
{
	/// <summary>
	/// Represents a launch optics packet.
	/// </summary>
	public class LaunchPacket
	{
		/// <summary>
		/// Size of LaunchPacket.
		/// </summary>
		public const int SizeOf = 30;

		/// <summary>
		/// Packet sync count reserved for generated packets.
		/// </summary>
		public const ushort UnsynchronizedPacketSyncCount = 0xFFFF;

		/// <summary>
		/// Constructs <see cref="LaunchPacket"/> instance.
		/// </summary>
		public LaunchPacket()
		{
		}

		/// <summary>
		/// Constructs <see cref="LaunchPacket"/> instance.
		/// </summary>
		/// <param name="packet">Packet to copy.</param>
		[SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods", MessageId = "0")]
		public LaunchPacket(LaunchPacket packet) : this()
		{
			// The copy goes through CopyTo, so a field added to the class must also be added there
			// or copies will lose it.
			Guard.ArgumentNotNull(packet, "packet");
			packet.CopyTo(this);
		}

		/// <summary>
		/// Gets or sets the angle sensor signal A.
		/// </summary>
		public ushort AngleA { get; set; }

		/// <summary>
		/// Gets or sets the magnitude sensor signal A.
		/// </summary>
		public ushort MagnitudeA { get; set; }

		/// <summary>
		/// Gets or sets the count of signal A.
		/// </summary>
		public int CountA { get; set; }

		/// <summary>
		/// Gets or sets the angle sensor signal B.
		/// </summary>
		public ushort AngleB { get; set; }

		/// <summary>
		/// Gets or sets the magnitude sensor signal B.
		/// </summary>
		public ushort MagnitudeB { get; set; }

		/// <summary>
		/// Gets or sets the count of signal B.
		/// </summary>
		public int CountB { get; set; }

		/// <summary>
		/// Gets or sets the angle sensor signal C.
		/// </summary>
		public ushort AngleC { get; set; }

		/// <summary>
		/// Gets or sets the magnitude sensor signal C.
		/// </summary>
		public ushort MagnitudeC { get; set; }

		/// <summary>
		/// Gets or sets the count of signal C.
		/// </summary>
		public int CountC { get; set; }

		/// <summary>
		/// Gets or sets the synchronization count.
		/// </summary>
		public ushort SyncCount { get; set; }

		/// <summary>
		/// Gets or sets the temperature of device, in 0.01 degrees.
		/// </summary>
		public short Temperature { get; set; }

		/// <summary>
		/// Gets the LaunchPacket status flags.
		/// </summary>
		public LaunchStatus Status { get; set; }

		/// <summary>
		/// Copies all fields into another instance.
		/// </summary>
		/// <param name="packet">Destination.</param>
		[SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods", MessageId = "0")]
		public void CopyTo(LaunchPacket packet)
		{
			// Every settable field is copied, including Status and SyncCount, so a copy keeps its
			// place in the packet sequence.
			Guard.ArgumentNotNull(packet, "packet");
			packet.AngleA = AngleA;
			packet.MagnitudeA = MagnitudeA;
			packet.CountA = CountA;
			packet.AngleB = AngleB;
			packet.MagnitudeB = MagnitudeB;
			packet.CountB = CountB;
			packet.AngleC = AngleC;
			packet.MagnitudeC = MagnitudeC;
			packet.CountC = CountC;
			packet.SyncCount = SyncCount;
			packet.Temperature = Temperature;
			packet.Status = Status;
		}
	}
}
