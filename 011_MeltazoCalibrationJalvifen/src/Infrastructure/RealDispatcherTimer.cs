/*
 * Adapts a WPF DispatcherTimer to ITimer, so callbacks run on the dispatcher's thread at each Tick
 * and receive the state stored in the timer's Tag. Only strictly periodic timing is supported: a
 * due time different from the period throws NotSupportedException. Dispose detaches the Tick
 * handler and stops the timer.
 */
using System;
using System.Threading;
using System.Windows.Threading;

namespace Meltazo.Calibration.Jalvifen.Infrastructure
{
    public class RealDispatcherTimer : ITimer, IDisposable
    {
        private DispatcherTimer m_timer;
        /// <summary>
        /// Null until Start is called; TimerTick does nothing while it is null.
        /// </summary>
        private TimerCallback m_callback;

        public RealDispatcherTimer()
        {
            m_timer = new DispatcherTimer();
            m_timer.Tick += new EventHandler(TimerTick);
        }

        /// <summary>
        /// Only sets the interval and returns true; it neither starts nor stops the timer.
        /// </summary>
        public bool Change(int dueTime, int period)
        {
            if (dueTime != period)
            {
                throw new NotSupportedException();
            }
            // The period is in milliseconds, so 500 gives a Tick every half second, with the first
            // Tick one interval after Start.
            m_timer.Interval = new TimeSpan(0, 0, 0, 0, period);
            return true;
        }

        public void Start(TimerCallback callback, object state, int dueTime, int period)
        {
            if (dueTime != period)
            {
                throw new NotSupportedException();
            }
            m_callback = callback;

            m_timer.Tag = state;
            m_timer.Interval = new TimeSpan(0, 0, 0, 0, period);
            m_timer.Start();
        }

        private void TimerTick(object sender, EventArgs e)
        {
            // Copied to a local so the null check and the call use the same delegate.
            var cb = m_callback;
            if (cb != null)
            {
                cb(m_timer.Tag);
            }
        }

        /// <summary>
        /// Reuses the interval already set, for example by Change, and passes null as the state.
        /// </summary>
        public void Start(TimerCallback callback)
        {
            Start(callback, null, (int)m_timer.Interval.TotalMilliseconds, (int)m_timer.Interval.TotalMilliseconds);
        }

        public void Stop()
        {
            m_timer.Stop();
        }

        public void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
        }

        private void Dispose(bool disposing)
        {
            if (disposing)
            {
                // Removing a freshly created delegate works because delegates over the same method
                // and target compare equal.
                m_timer.Tick -= new EventHandler(TimerTick);
                Stop();
            }
        }
    }
}
