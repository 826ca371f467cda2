/*
 * Carries the new ConnectionStatus to handlers of a connection-status change event; the value is
 * fixed at construction and can only be read.
 */
using System;

namespace Meltazo.Calibration
{
    public class ConnectionStatusChangedEventArgs : EventArgs
    {
        private ConnectionStatus m_status;

        public ConnectionStatusChangedEventArgs(ConnectionStatus status)
        {
            m_status = status;
        }

        public ConnectionStatus ConnectionStatus
        {
            get
            {
                return m_status;
            }
        }
    }
}
