namespace Meltazo.Calibration.Devices.XL
{
    using System;
    using Meltazo.Calibration.Laser;
    using Meltazo.IO.ChannelFilters;

    /// <summary>
    /// Processes a XL-80 packet into a laser frame.
    /// </summary>
    public class XL80PacketProcessor
    {
        /// <summary>
        /// Number of counts per wavelength.
        /// </summary>
        private const int NumberOfCountsPerWavelength = 16384;

        /// <summary>
        /// Error status bits for which a reading is invalid.
        /// </summary>
        private const int InvalidReadingStatusMask = 0x29A;

        /// <summary>
        /// Channel filter to apply.
        /// </summary>
        private ChannelFilter m_filter;

        /// <summary>
        /// The frame to process packets into.
        /// </summary>
        private LaserFrame m_frame;

        /// <summary>
        /// Called after the frame has been populated.
        /// </summary>
        private Action<LaserFrame> m_postFilter;

        /// <summary>
        /// Initializes a new instance of the <see cref="XL80PacketProcessor"/> class.
        /// </summary>
        /// <param name="filter">The filter.</param>
        /// <param name="postFilter">Called after filtering has been performed.</param>
        public XL80PacketProcessor(ChannelFilter filter, Action<LaserFrame> postFilter)
        {
            Guard.ArgumentNotNull(filter, nameof(filter));
            Guard.ArgumentNotNull(postFilter, nameof(postFilter));

            m_filter = filter;
            m_postFilter = postFilter;
            // Until the first frame is processed, the reading is NaN and the status reports the
            // head as not stable.
            m_frame = new LaserFrame
            {
                LatestReading = double.NaN,
                LaserErrorStatus = LaserErrorStatus.HeadNotStable,
            };
        }

        /// <summary>
        /// Gets the laser error status.
        /// </summary>
        public LaserErrorStatus LaserErrorStatus
        {
            get { return m_frame.LaserErrorStatus; }
        }

        /// <summary>
        /// Gets the signal strength.
        /// </summary>
        public int SignalStrength
        {
            get { return m_frame.SignalStrength; }
        }

        /// <summary>
        /// Gets the latest reading.
        /// </summary>
        public double LatestReading
        {
            get { return m_frame.LatestReading; }
        }

        /// <summary>
        /// Process a buffer of frames.
        /// </summary>
        /// <param name="frames">The buffer.</param>
        /// <param name="offset">The offset.</param>
        /// <param name="count">The number of frames.</param>
        public void Process(XLFrame[] frames, int offset, int count)
        {
            if (frames == null)
            {
                throw new ArgumentNullException("frames");
            }

            // Only an empty array is rejected; offset and count are not range checked.
            if (frames.Length < 1)
            {
                throw new ArgumentException("", "frames");
            }

            // count is the number of frames, so frames run from offset up to offset + count -
            // 1.
            for (int i = offset; i < offset + count; i++)
            {
                XLFrame frame = frames[i];
                LaserErrorStatus errorStatus = LaserErrorStatusHelper.ToLaserErrorStatus(frame.Status);
                // A pending reset is carried into every frame's status until the filter clears it.
                if (m_filter.IsResetPending)
                {
                    errorStatus |= LaserErrorStatus.Reset;
                }

                // Status must be stored before ToReading, which reads it back through the
                // LaserErrorStatus property.
                m_frame.LaserErrorStatus = errorStatus;
                m_frame.Timestamp = frame.Timestamp;
                m_frame.SignalStrength = ToSignalStrength(frame.SignalStrength);
                m_frame.LatestReading = this.ToReading(frame.Count, this.LaserErrorStatus);
                m_frame.TriggerKind = frame.TriggerKind;
                m_frame.TriggerTime = frame.TriggerTime;
                // The same frame object is reused for every call, so a callback that keeps it must
                // copy it, for example with the copy constructor.
                this.m_postFilter(m_frame);
            }
        }

        /// <summary>
        /// Convert the counts to a microns reading.
        /// </summary>
        /// <param name="counts">The raw reading.</param>
        /// <param name="status">The current laser status.</param>
        /// <returns>The reading.</returns>
        private double ToReading(long counts, LaserErrorStatus status)
        {
            // For example, 32768 counts give 2.0 wavelengths.
            double reading = counts / (double)NumberOfCountsPerWavelength;

            // Invalid readings become NaN but still go through the filter, so the filter sees
            // every sample.
            if (((int)status & InvalidReadingStatusMask) != 0)
            {
                reading = double.NaN;
            }

            return this.m_filter.Process(reading);
        }

        /// <summary>
        /// Convert the raw signal strength to a signal strength.
        /// </summary>
        /// <param name="raw">The raw signal strength.</param>
        /// <returns>The signal strength.</returns>
        private static int ToSignalStrength(int raw)
        {
            // Maps 0 to 255 onto 0 to about 141; for example a raw value of 255 gives 141, since
            // the result is truncated.
            return (int)((raw * (Math.Sqrt(2) * 100)) / 255);
        }
    }
}
