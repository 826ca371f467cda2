using System;
using System.Diagnostics.CodeAnalysis;
using System.Runtime.Serialization;

namespace Meltazo.Calibration.Devices.XM
{
	/// <summary>
	/// Launch configuration.
	/// </summary>
	public class LaunchConfiguration
	{
		/// <summary>
		/// Constructs <see cref="LaunchConfiguration"/> instance.
		/// </summary>
		public LaunchConfiguration()
		{
			// SelfHeating is never null on a new instance, though the setter can still set it to
			// null.
			SelfHeating = new SelfHeatingCompensation();
		}

		/// <summary>
		/// Self heating.
		/// </summary>
		public SelfHeatingCompensation SelfHeating { get; set; }
	}

	/// <summary>
	/// Receiver configuration.
	/// </summary>
	public class ReceiverConfiguration : IEquatable<ReceiverConfiguration>
	{
		/// <summary>
		/// Constructs <see cref="ReceiverConfiguration"/> instance.
		/// </summary>
		public ReceiverConfiguration()
		{
			// Equals dereferences Psd1, Psd2 and SelfHeating, so these defaults keep a new
			// instance comparable.
			Psd1 = new StraightnessConfiguration();
			Psd2 = new StraightnessConfiguration();
			SelfHeating = new SelfHeatingCompensation();
		}

		/// <summary>
		/// Psd1.
		/// </summary>
		public StraightnessConfiguration Psd1 { get; set; }

		/// <summary>
		/// Psd2.
		/// </summary>
		public StraightnessConfiguration Psd2 { get; set; }

		/// <summary>
		/// Wollaston rotation.
		/// </summary>
		public double WollastonRotation { get; set; }

		/// <summary>
		/// X offset.
		/// </summary>
		public double OffsetX { get; set; }

		/// <summary>
		/// Y offset.
		/// </summary>
		public double OffsetY { get; set; }

		/// <summary>
		/// Roll scale.
		/// </summary>
		public double RollScale { get; set; }

		/// <summary>
		/// Straightness calibrated range.
		/// </summary>
		public double StraightnessCalibratedRange { get; set; }

		/// <summary>
		/// Self heating.
		/// </summary>
		public SelfHeatingCompensation SelfHeating { get; set; }

		/// <summary>
		/// Pitch scale.
		/// </summary>
		public double RetroPitchScale { get; set; }

		/// <summary>
		/// Yaw scale.
		/// </summary>
		public double RetroYawScale { get; set; }

		/// <summary>
		/// ABS Pitch scale.
		/// </summary>
		public double AbsPitchScale { get; set; }

		/// <summary>
		/// ABS Yaw scale.
		/// </summary>
		public double AbsYawScale { get; set; }

		/// <summary>
		/// Calibration date.
		/// </summary>
		public System.DateTime CalibrationDate { get; set; }

		/// <summary>
		/// Checks whether objects are equal by value.
		/// </summary>
		/// <param name="other">Second object.</param>
		/// <returns>The result of equality.</returns>
		[SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods", MessageId = "0")]
		public bool Equals(ReceiverConfiguration other)
		{
			// A null argument throws, and a null Psd1, Psd2 or SelfHeating on this instance throws
			// as well.
			Guard.ArgumentNotNull(other, "other");
			// WollastonRotation is not in the comparison, so two configurations that differ only
			// in it compare equal.
			return OffsetX == other.OffsetX &&
				   OffsetY == other.OffsetY &&
				   Psd1.Equals(other.Psd1) &&
				   Psd2.Equals(other.Psd2) &&
				   RetroPitchScale == other.RetroPitchScale &&
				   RetroYawScale == other.RetroYawScale &&
				   RollScale == other.RollScale &&
				   SelfHeating.Equals(other.SelfHeating) &&
				   StraightnessCalibratedRange == other.StraightnessCalibratedRange &&
				   AbsPitchScale == other.AbsPitchScale &&
				   AbsYawScale == other.AbsYawScale &&
				   CalibrationDate == other.CalibrationDate;
		}
	}

	/// <summary>
	/// XM60 configuration.
	/// </summary>
	[DataContract]
	public class XM60Configuration
	{
		/// <summary>
		/// Besides the field, the launch configuration can be reached through the
		/// LaunchConfiguration property.
		/// </summary>
		[SuppressMessage("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")]
		private LaunchConfiguration m_launchConfiguration;
		private ReceiverConfiguration m_receiverConfiguration;

		/// <summary>
		/// Constructs <see cref="XM60Configuration"/> instance with a default <see cref="LaunchConfiguration"/>/<see cref="ReceiverConfiguration"/>.
		/// </summary>
		public XM60Configuration()
		{
			m_launchConfiguration = new LaunchConfiguration();
			m_receiverConfiguration = new ReceiverConfiguration();
		}

		/// <summary>
		/// Constructs a <see cref="XM60Configuration"/> instance.
		/// </summary>
		/// <param name="launchConfig">Launch configuration.</param>
		/// <param name="receiverConfig">Receiver configuration.</param>
		public XM60Configuration(LaunchConfiguration launchConfig, ReceiverConfiguration receiverConfig)
		{
			// Arguments are stored as given, with no null check; a null receiverConfig makes every
			// derived getter below throw.
			m_launchConfiguration = launchConfig;
			m_receiverConfiguration = receiverConfig;
		}

		/// <summary>
		/// Gets or sets the launch configuration.
		/// </summary>
		[DataMember]
		public LaunchConfiguration LaunchConfiguration
		{
			get { return m_launchConfiguration; }
			set { m_launchConfiguration = value; }
		}


		/// <summary>
		/// Gets or sets the receiver configuration.
		/// </summary>
		[DataMember]
		public ReceiverConfiguration ReceiverConfiguration
		{
			get { return m_receiverConfiguration; }
			set { m_receiverConfiguration = value; }
		}

		/// <summary>
		/// Gets the pitch scale.
		/// </summary>
		public double PitchScale
		{
			// The getters from here down read straight through to the receiver configuration and
			// keep no copies, so they follow any later change to it.
			get { return m_receiverConfiguration.RetroPitchScale; }
		}

		/// <summary>
		/// Gets the yaw scale.
		/// </summary>
		public double YawScale
		{
			get { return m_receiverConfiguration.RetroYawScale; }
		}

		/// <summary>
		/// Gets the straightness-1 configuration.
		/// </summary>
		public StraightnessConfiguration Psd1Configuration
		{
			get { return m_receiverConfiguration.Psd1; }
		}

		/// <summary>
		/// Gets the straightness-2 configuration.
		/// </summary>
		public StraightnessConfiguration Psd2Configuration
		{
			get { return m_receiverConfiguration.Psd2; }
		}

		/// <summary>
		/// Gets the straightness calibrated range.
		/// </summary>
		public double StraightnessCalibratedRange
		{
			get { return m_receiverConfiguration.StraightnessCalibratedRange; }
		}

		/// <summary>
		/// Gets the X-axis offset in counts.
		/// </summary>
		public double PsdOffsetXCounts
		{
			get { return m_receiverConfiguration.OffsetX; }
		}

		/// <summary>
		/// Gets the Y-axis offset in counts.
		/// </summary>
		public double PsdOffsetYCounts
		{
			get { return m_receiverConfiguration.OffsetY; }
		}

		/// <summary>
		/// Gets the roll-signal scale.
		/// </summary>
		public double RollScale
		{
			get { return m_receiverConfiguration.RollScale; }
		}

		/// <summary>
		/// Gets the Wollaston rotation.
		/// </summary>
		public double WollastonRotation
		{
			get { return m_receiverConfiguration.WollastonRotation; }
		}
	}
}
