/*
 * Decides when a stream of values has stayed within a band for long enough. Each CheckStability
 * call keeps only the newest unbroken run in which every value lies within the stability width of
 * every other, and compares that run's length with the dwell count. Reset empties the run, and
 * progress reports run length as a percentage of dwell.
 */
using Meltazo.Calibration.Devices.XM;
using System;
using System.Collections.Generic;
using System.Diagnostics.CodeAnalysis;

namespace Meltazo.Calibration.Jalvifen.Models.XM60
{
    public class XM60StabilityBuffer
    {
        /// <param name="dwell">The number of stable readings needed before triggering. Must not be negative.</param>
        /// <param name="progress">Used to indicate how long until the trigger criteria is met.</param>
        public XM60StabilityBuffer(double stability, double dwell, IProgress<double> progress)
        {
            if (dwell < 0.0)
            {
                throw new ArgumentOutOfRangeException("dwell", "TriggerDwell");
            }
            if (stability < 0.0)
            {
                throw new ArgumentOutOfRangeException("stability", "TriggerStability");
            }

            m_progress = progress;
            m_stability = stability;
            // Kept as a double so the progress division below is floating-point.
            m_triggerDwellCount = dwell;
            m_buffer = new List<double>();
        }

        public void Reset()
        {
            m_buffer.Clear();
            if (m_progress != null)
            {
                m_progress.Report(0.0);
            }
        }

        [SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods", MessageId = "0")]
        public bool CheckStability(double value)
        {
            Guard.ArgumentNotNull(value, "value");

            m_buffer.Add(value);
            var ul = value + m_stability;
            var ll = value - m_stability;

            // Walks backwards from the newest value, narrowing [ll, ul] to the overlap of every
            // value's band. Example with stability 0.5: buffer [2.0, 1.0, 1.2] plus 1.1 gives
            // bounds 0.6–1.6, then 0.7–1.6, then 0.7–1.5. Since 2.0 is outside, it is dropped,
            // leaving [1.0, 1.2, 1.1].
            for (var index = m_buffer.Count - 2; index >= 0; --index)
            {
                value = m_buffer[index];
                if (value > ul || value < ll)
                {
                    m_buffer.RemoveRange(0, index + 1);
                    break;
                }

                ul = Math.Min(ul, value + m_stability);
                ll = Math.Max(ll, value - m_stability);
            }


            if (m_progress != null)
            {
                // Example: a run of 3 with dwell 6 reports 50. The run keeps growing while values
                // stay stable, so reports can exceed 100.
                m_progress.Report((m_buffer.Count / m_triggerDwellCount) * 100.0);
            }

            return m_buffer.Count >= m_triggerDwellCount;
        }

        private double m_stability;
        private double m_triggerDwellCount;
        private List<double> m_buffer;
        private IProgress<double> m_progress;
    }
}
