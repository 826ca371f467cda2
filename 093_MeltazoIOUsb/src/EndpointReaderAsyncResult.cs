namespace Meltazo.IO.Usb
{
    using System;
    using System.Threading;

    /// <summary>
    /// The result of AsyncEndpointReader.BeginRead: hands each transfer to the transfer callback
    /// and completes, with any exception of the reader thread, when that thread exits.
    /// </summary>
    internal sealed class EndpointReaderAsyncResult : IAsyncResult
    {
        private readonly TransferCompleteCallback m_transferComplete;
        private readonly AsyncCallback m_readComplete;
        private readonly object m_state;
        private readonly ManualResetEvent m_waitHandle = new ManualResetEvent(false);
        private volatile bool m_isCompleted;

        public EndpointReaderAsyncResult(TransferCompleteCallback transferComplete, AsyncCallback readComplete, object state)
        {
            m_transferComplete = transferComplete;
            m_readComplete = readComplete;
            m_state = state;
        }

        public Exception Exception { get; set; }

        public object AsyncState
        {
            get { return m_state; }
        }

        public WaitHandle AsyncWaitHandle
        {
            get { return m_waitHandle; }
        }

        public bool CompletedSynchronously
        {
            get { return false; }
        }

        public bool IsCompleted
        {
            get { return m_isCompleted; }
        }

        /// <summary>
        /// Passes a completed transfer on; returns true when the callback asks to stop reading.
        /// </summary>
        public bool OnTransferComplete(byte[] buffer, int count)
        {
            return m_transferComplete != null && m_transferComplete(buffer, count);
        }

        public void CallUserCallback()
        {
            m_isCompleted = true;
            m_waitHandle.Set();
            if (m_readComplete != null)
            {
                m_readComplete(this);
            }
        }
    }
}
