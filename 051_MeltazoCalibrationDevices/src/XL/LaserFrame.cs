namespace Meltazo.Calibration.Devices.XL
{
    using Meltazo.Calibration.Laser;

    /// <summary>
    /// Describes a frame from the laser unit.
    /// </summary>
    public class LaserFrame
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="LaserFrame"/> class.
        /// </summary>
        public LaserFrame()
        {
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="LaserFrame"/> class from the one provided.
        /// </summary>
        /// <param name="frame">A frame.</param>
        [System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods", MessageId = "0")]
        public LaserFrame(LaserFrame frame)
        {
            // Copies every property, giving a snapshot that later changes to the source do not
            // affect.
            Guard.ArgumentNotNull(frame, nameof(frame));

            this.LaserErrorStatus = frame.LaserErrorStatus;
            this.SignalStrength = frame.SignalStrength;
            this.LatestReading = frame.LatestReading;
            this.Timestamp = frame.Timestamp;
            this.TriggerKind = frame.TriggerKind;
            this.TriggerTime = frame.TriggerTime;
        }

        /// <summary>
        /// Gets or sets the laser error status.
        /// </summary>
        public LaserErrorStatus LaserErrorStatus { get; set; }

        /// <summary>
        /// Gets or sets the signal strength.
        /// </summary>
        public int SignalStrength { get; set; }

        /// <summary>
        /// Gets or sets the latest reading (in microns).
        /// </summary>
        public double LatestReading { get; set; }

        /// <summary>
        /// Gets or sets the timestamp of the frame.
        /// </summary>
        public ulong Timestamp { get; set; }

        /// <summary>
        /// Gets or sets the trigger kind.
        /// </summary>
        public XLTriggerKind TriggerKind { get; set; }

        /// <summary>
        /// Gets or sets the trigger time.
        /// </summary>
        public double TriggerTime { get; set; }
    }
}
