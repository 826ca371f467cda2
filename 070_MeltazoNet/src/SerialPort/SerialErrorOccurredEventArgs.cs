/*
 * Carries an error bit set and exposes single bits as flags: bit 0 is RX overflow, bit 1 overrun,
 * bit 2 parity, bit 3 framing and bit 8 TX full. For example, 0x105 sets IsRXQueueOverflow,
 * IsParityError and IsTXQueueFull.
 */
using System;

namespace Meltazo.Net.SerialPort
{
    public class SerialErrorOccurredEventArgs : EventArgs
    {
        private int m_error;

        public SerialErrorOccurredEventArgs(int error) 
        { 
            m_error = error; 
        }

        public bool IsTXQueueFull
        {
            get { return (((m_error >> 8) & 1) != 0); }
        }

        public bool IsRXQueueOverflow
        {
            get { return ((m_error & 1) != 0); }
        }

        public bool IsBufferOverrun
        {
            get { return ((m_error >> 1) & 1) != 0; }
        }

        public bool IsParityError
        {
            get { return ((m_error >> 2) & 1) != 0; }
        }

        public bool IsFramingError
        {
            get { return ((m_error >> 3) & 1) != 0; }
        }
    }
}
