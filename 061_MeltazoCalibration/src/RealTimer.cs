/*
 * Wraps a single System.Threading.Timer behind ITimer: Start creates it, Change reschedules it,
 * and Stop and Dispose halt and release it. Interlocked operations keep at most one timer in the
 * slot.
 */
using System;
using System.Diagnostics.CodeAnalysis;
using System.Threading;

namespace Meltazo.Calibration
{
    public class RealTimer : ITimer, IDisposable
    {
        private Timer m_timer = null;

        [SuppressMessage("Microsoft.Reliability", "CA2000:Dispose objects before losing scope")]
        public void Start(TimerCallback callback)
        {
            // Installs the new timer only when the slot is empty; otherwise it throws
            // InvalidOperationException and keeps the existing timer. A timer built from a
            // callback alone does not fire until Change schedules it.
            if (Interlocked.CompareExchange(ref m_timer, new Timer(callback), null) != null)
            {
                throw new InvalidOperationException();
            }
        }

        [SuppressMessage("Microsoft.Reliability", "CA2000:Dispose objects before losing scope")]
        public void Start(TimerCallback callback, object state, int dueTime, int period)
        {
            if (Interlocked.CompareExchange(ref m_timer, new Timer(callback, state, dueTime, period), null) != null)
            {
                throw new InvalidOperationException();
            }
        }

        public bool Change(int dueTime, int period)
        {
            // Compare-exchanging null with null is an atomic read; Change throws when no timer is
            // held.
            if (Interlocked.CompareExchange(ref m_timer, null, null) == null)
            {
                throw new InvalidOperationException();
            }

            return m_timer.Change(dueTime, period);
        }

        public void Stop()
        {
            // Exchange takes the timer out atomically, so concurrent Stop calls dispose it only
            // once and a later Stop does nothing.
            var timer = Interlocked.Exchange(ref m_timer, null);
            if (timer != null)
            {
                timer.Change(Timeout.Infinite, Timeout.Infinite);
                timer.Dispose();
            }
        }

        #region IDisposable Members

        public void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
        }

        private void Dispose(bool disposing)
        {
            if (disposing)
            {
                Stop();
            }
        }

        #endregion
    }
}
