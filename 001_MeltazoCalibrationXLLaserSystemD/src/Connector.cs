namespace Meltazo.Calibration.XLLaserSystem.DX10Sdk
{
    using System;
    using System.Collections.Generic;
    using System.Threading;

    /// <summary>
    /// This class is a singleton using double-check locking for thread safety
    /// </summary>
    public class Connector : IDisposable
    {
        /// <summary>
        /// volatile so that the unlocked first check in Instance sees a fully built object.
        /// </summary>
        static volatile Connector _instance = null;
        List<Connection> m_connections = new List<Connection>();
        Timer m_pollingLoopTimer;

        private Connector()
        {
        }

        /// <summary>
        /// Instances this instance.
        /// </summary>
        /// <returns></returns>
        public static Connector Instance()
        {
            // this double lock is intentional
            if (_instance == null)
            {
                // The second check inside the lock stops two threads that both passed the first
                // check from creating two instances.
                lock (typeof(Connector))
                {
                    if (_instance == null)
                    {
                        _instance = new Connector();
                    }
                }
            }
            return _instance;
        }

        /// <summary>
        /// Polls for connection.
        /// </summary>
        /// <param name="item">The item.</param>
        /// <param name="serialNumber">The serial number.</param>
        public void PollForConnection(Connectable item, string serialNumber)
        {
            Connection newConnection = new Connection(item, serialNumber);
            // Duplicates are judged by Connection's own equality, so a pair already waiting is not
            // added twice.
            if (!m_connections.Contains(newConnection))
            {
                m_connections.Add(newConnection);
                if (m_pollingLoopTimer == null)
                {
                    // One timer serves all pending connections. It first fires after 5 s, then
                    // every 5 s.
                    m_pollingLoopTimer = new Timer(new TimerCallback(PollingLoopCallback), null, 5000, 5000);
                }
            }
        }

        /// <summary>
        /// Recconnect each of the items in the list on every timer tick.
        /// </summary>
        /// <param name="state">The important state to carry into the callback, but unused.</param>
        private void PollingLoopCallback(Object state)
        {
            for (int i = 0; i < m_connections.Count; i++)
            {
                // Failed connections stay in the list and are retried on every tick.
                if (m_connections[i].Item.Connect(m_connections[i].SerialNumber))
                {
                    m_connections.RemoveAt(i);
                    // Steps back so the element that moved into slot i is not skipped.
                    i--;
                }
            }
            if (m_connections.Count == 0)
            {
                // Stopped once nothing is pending. A later PollForConnection creates a new timer.
                m_pollingLoopTimer.Dispose();
                m_pollingLoopTimer = null;
            }
        }

        #region IDisposable Members
        /// <summary>
        /// Performs application-defined tasks associated with freeing, releasing, or resetting unmanaged resources.
        /// </summary>
        public void Dispose()
        {
            this.Dispose(true);
            GC.SuppressFinalize(this);
        }

        private bool disposed;

        /// <summary>
        /// Releases unmanaged and - optionally - managed resources
        /// </summary>
        /// <param name="disposing"><c>true</c> to release both managed and unmanaged resources; <c>false</c> to release only unmanaged resources.</param>
        protected virtual void Dispose(bool disposing)
        {
            if (!this.disposed)
            {
                this.disposed = true;
                if (disposing)
                {
                    // Dispose managed resources.
                    if (m_pollingLoopTimer != null)
                    {
                        m_pollingLoopTimer.Dispose();
                    }
                }
            }
        }

        /// <summary>
        /// Finalizes an instance of the <see cref="Connector"/> class.
        /// </summary>
        ~Connector()
        {
            Dispose(false);
        }
        #endregion
    }
}
