using System;
using System.Collections.Generic;
using System.Diagnostics.CodeAnalysis;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Threading;
using System.Threading.Tasks;
using Meltazo.Calibration.Devices.XM;
using Meltazo.IO.ChannelFilters;

namespace Meltazo.Calibration.Jalvifen.Models.XM60
{
    /// <summary>
    /// Collects receiver roll readings while a measurement runs and faults the returned task as
    /// soon as a packet carries a light fault status bit. Packets can optionally be written to a
    /// log file.
    /// </summary>
    public class XM60LightMonitor : IDisposable
    {
        /// <summary>
        /// Window length of the roll averaging filter. Readings are only collected once the filter
        /// returns a number rather than NaN.
        /// </summary>
        private const int AverageFilterSize = 109;
        /// <summary>
        /// Any receiver status bit in this mask counts as a light fault.
        /// </summary>
        private const int LightFaultStatusMask = 0x1D8002;

        private XM60PacketRecorder m_xm60PacketRecorder;
        private IList<double> m_averageRollReadings;
        private BoxcarFilter m_averageFilter;
        private TaskCompletionSource<Object> m_tcs;

        [SuppressMessage("Microsoft.Usage", "CA2211:NonConstantFieldsShouldNotBeVisible")]
        public static XM60LightMonitor NullMonitor = new NullXM60LightMonitor();

        /// <summary>
        /// Initializes a new instance of the <see cref="XM60LightMonitor"/> class.
        /// </summary>
        public XM60LightMonitor()
        {
            m_xm60PacketRecorder = XM60PacketRecorder.NullRecorder;
        }

        /// <summary>
        /// Monitor the XM-60 light levels.
        /// </summary>
        /// <returns>The task that is complete when the monitoring finishes.</returns>
        /// <exception cref="LightMonitorException">Heterodyne light is too high.</exception>
        public Task MonitorLightLevels(CancellationToken token)
        {
            // A fresh completion source is made on every call, so StopMonitoring, NotifyFailed and
            // Process act on the most recent monitoring run.
            m_tcs = new TaskCompletionSource<Object>();
            // Cancelling the token cancels the task only when it has not already completed with a
            // result or an exception.
            token.Register(() => m_tcs.TrySetCanceled());
            string fileName = DateTime.Now.ToString("yyyyMMdd-HHmmss", CultureInfo.InvariantCulture) + "_AmbientLightLog.xm60";
            string folder = Environment.GetFolderPath(Environment.SpecialFolder.CommonDocuments);
            folder += @"\Meltazo Carto\";
            // A new recorder is opened only when packet logging is switched on. Otherwise the null
            // recorder is used, so Record and Dispose can always be called.
            if (Properties.Settings.Default.LogPackets == true)
            {
                Directory.CreateDirectory(folder);
                string filePath = Path.Combine(folder, fileName);
                m_xm60PacketRecorder = new XM60PacketRecorder(filePath);
            }
            else
            {
                m_xm60PacketRecorder = XM60PacketRecorder.NullRecorder;
            }
            // The filter and reading list are rebuilt here, so readings from an earlier run never
            // reach the new result.
            m_averageFilter = new BoxcarFilter(AverageFilterSize);
            m_averageRollReadings = new List<double>();
            return m_tcs.Task;
        }

        /// <summary>
        /// Finishes monitoring an stops internal monitoring processes.
        /// </summary>
        public void StopMonitoring()
        {
            // The recorder is swapped for the null recorder before it is disposed, so a second
            // stop or fail call disposes the null recorder and not the file recorder twice.
            Interlocked.Exchange(ref m_xm60PacketRecorder, XM60PacketRecorder.NullRecorder).Dispose();
            // This completes the task only if it is still pending; a light fault reported earlier
            // is kept.
            m_tcs.TrySetResult(null);
        }

        /// <summary>
        /// Notify that the monitor failed in a high light level environemtn.
        /// </summary>
        public virtual void NotifyFailed()
        {
            Interlocked.Exchange(ref m_xm60PacketRecorder, XM60PacketRecorder.NullRecorder).Dispose();
            m_tcs.TrySetException(new LightMonitorException());
        }

        /// <summary>
        /// Processes receiver packets.
        /// </summary>
        /// <param name="buffer">The buffer containing the packets.</param>
        /// <param name="offset">The offset of the first packet to process.</param>
        /// <param name="count">The number of packets to process.</param>
        /// <exception cref="ArgumentNullException"><paramref name="buffer"/> is <b>null</b>.</exception>
        /// <exception cref="ArgumentOutOfRangeException"><paramref name="offset"/> is out of the array bounds. <para>-or-</para><paramref name="count"/> 
        /// produces a range that exceeds the bounds of the array.</exception>
        [SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods", MessageId = "0")]
        public virtual void Process(ReceiverPacket[] buffer, int offset, int count)
        {
            Guard.BufferArgumentInvalid(buffer, offset, count);
            m_xm60PacketRecorder.Record(buffer, offset, count);

            // This loops over the same offset and count range that was recorded.
            for (int i = offset; i < offset + count; i++)
            {
                var packet = buffer[i];
                // The first faulted packet ends processing of the rest of the buffer and faults
                // the task.
                if (((int)packet.Status & LightFaultStatusMask) != 0)
                {
                    m_tcs.TrySetException(new LightMonitorException());
                    return;
                }

                double averageRollReading;
                double rollReading = packet.Roll;
                averageRollReading = m_averageFilter.Process(rollReading);
                // The filter returns NaN until it has enough samples, and those values are dropped
                // so that Max and Min stay meaningful.
                if (double.IsNaN(averageRollReading) == false)
                {
                    m_averageRollReadings.Add(averageRollReading);
                }
            }
        }

        /// <summary>
        /// Processes launch packets.
        /// </summary>
        /// <param name="buffer">The buffer containing the packets.</param>
        /// <param name="offset">The offset of the first packet to process.</param>
        /// <param name="count">The number of packets to process.</param>
        /// <exception cref="ArgumentNullException"><paramref name="buffer"/> is <b>null</b>.</exception>
        /// <exception cref="ArgumentOutOfRangeException"><paramref name="offset"/> is out of the array bounds. <para>-or-</para><paramref name="count"/> 
        /// produces a range that exceeds the bounds of the array.</exception>
        public virtual void Process(LaunchPacket[] buffer, int offset, int count)
        {
            m_xm60PacketRecorder.Record(buffer, offset, count);
        }

        /// <summary>
        /// Calculates the final result for light interference level.
        /// </summary>
        /// <returns>The final light interference level in millidegrees.</returns>
        public double CalculateLightInterferenceLevel()
        {
            // Returns NaN when monitoring was never started or the filter never produced a value.
            if (m_averageRollReadings == null || m_averageRollReadings.Count == 0)
            {
                return double.NaN;
            }
            // Peak-to-peak spread of the averaged roll, for example a maximum of 0.4 and a minimum
            // of 0.1 give 0.3.
            return m_averageRollReadings.Max() - m_averageRollReadings.Min();
        }

        #region IDisposable Support
        private Boolean disposedValue;

        protected virtual void Dispose(Boolean disposing)
        {
            if (!disposedValue)
            {
                if (disposing)
                {
                    m_xm60PacketRecorder.Dispose();
                }

                disposedValue = true;
            }
        }

        public void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
        }
        #endregion
    }
}
