namespace Meltazo.Calibration.XLLaserSystem.Laser
{
    using Meltazo.IO.ChannelFilters;
    using System;
    using System.IO;
    using Trace = System.Diagnostics.Trace;
    using Meltazo.IO;
    using System.Threading;

    /// <summary>
    /// Represents a single channel of the XL interferometer.
    /// </summary>
    internal class XLChannelSource : IDisposable
    {
        /// <summary>
        /// Defines the service timeout in milliseconds.
        /// </summary>
        public const int Timeout = 1000; // (ms)

        /// <summary>
        /// Underlying communications transport.
        /// </summary>
        private XLProtocol m_protocol;

        /// <summary>
        /// Underlying decoder object.
        /// </summary>
        private IXLPacketDecoder m_decoder;

        /// <summary>
        /// Underlying data frame object.
        /// </summary>
        private IXLStandardFrame m_frame;

        /// <summary>
        /// Denotes whether a communications error has occurred.
        /// </summary>
        private bool m_communicationsError;

        /// <summary>
        /// The channel condition filter.
        /// </summary>
        private ChannelFilter m_channelFilter;

        /// <summary>
        /// The current collection of streaming statistics per channel.
        /// </summary>
        private XLChannelStatistics m_statistics;

        /// <summary>
        /// The worker thread.
        /// </summary>
        private Thread m_worker;

        /// <summary>
        /// Signal to deactivate the thread.
        /// </summary>
        private AutoResetEvent m_wakeupEvent;

        /// <summary>
        /// Denotes whether the thread has been deactivated.
        /// </summary>
        private volatile bool m_deactivated;

        /// <summary>
        /// Denotes whether the object instance has been disposed.
        /// </summary>
        private bool m_disposed;

        /// <summary>
        /// Constructs an instance.
        /// </summary>
        /// <param name="channelFilter">An instance of channel-specific filter.</param>
        /// <param name="protocol">The communications transport.</param>
        /// <param name="decoder">The stream decoder.</param>
        public XLChannelSource(ChannelFilter channelFilter, XLProtocol protocol, IXLPacketDecoder decoder)
        {
            if (channelFilter == null)
            {
                throw new ArgumentNullException(@"channelFilter");
            }
            if (protocol == null)
            {
                throw new ArgumentNullException(@"protocol");
            }
            if (decoder == null)
            {
                throw new ArgumentNullException(@"decoder");
            }
            m_protocol = protocol;
            m_decoder = decoder;
            // XLFrame is set before any decoding, so it is available before Start.
            m_frame = m_decoder.CurrentFrame;
            m_statistics = new XLChannelStatistics();
            m_wakeupEvent = new AutoResetEvent(false);
            m_channelFilter = channelFilter;
            m_channelFilter.ResetFilter();
        }

        /// <summary>
        /// Stops the service and closes all objects.
        /// </summary>
        public void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
        }

        /// <summary>
        /// Closes all objects.
        /// </summary>
        /// <param name="disposing">Whether cleaning up managed and unmanaged resources.</param>
        protected virtual void Dispose(bool disposing)
        {
            if (!m_disposed)
            {
                // The finalizer passes false, so Stop and Close run only from Dispose.
                if (disposing)
                {
                    Stop();
                    m_wakeupEvent.Close();
                }
            }
            m_disposed = true;
        }

        /// <summary>
        /// Stops the service and closes all objects.
        /// </summary>
        ~XLChannelSource()
        {
            Dispose(false);
        }

        /// <summary>
        /// Standard XL frame.
        /// </summary>
        public IXLStandardFrame XLFrame
        {
            get { return m_frame; }
        }

        /// <summary>
        /// Channel diagnostic information.
        /// </summary>
        public XLChannelStatistics ChannelStatistics
        {
            get { return m_statistics; }
        }

        /// <summary>
        /// Configures the XL system ready for streaming.
        /// </summary>
        public void Start()
        {
            // The instrument is configured before the worker starts streaming.
            m_protocol.SetStream(m_decoder.StreamKind, m_decoder.SlowSampleRate);
            m_protocol.SetConfigureFilter(m_decoder.FilterOption);
            m_communicationsError = false;
            // Clears any signal left from an earlier Stop, which would otherwise wake the new
            // worker at once.
            m_wakeupEvent.Reset();
            m_deactivated = false;
            m_worker = new Thread(new ThreadStart(MainService));
            m_worker.Start();
        }

        /// <summary>
        /// Stops the data stream with timeout.
        /// </summary>
        public void Stop()
        {
            // The flag is set before the event so the woken worker sees it on its loop check.
            if (!m_deactivated)
            {
                m_deactivated = true;
                m_wakeupEvent.Set();
            }
            // Null when Start was never called. Join has no timeout and waits for the worker to
            // exit.
            if (m_worker != null)
            {
                m_worker.Join();
            }
        }

        /// <summary>
        /// Denotes whether a communications error has occurred.
        /// </summary>
        public bool CommunicationsError
        {
            get { return m_communicationsError; }
        }

        /// <summary>
        /// Services the stream.
        /// </summary>
        protected virtual void Service()
        {
            var fifoStream = m_protocol.ReceiveStream as FifoStream;
            // Bytes per second of stream data: counts per second times bytes per packet, divided
            // by counts per packet. For example, 50000 counts/s with 16-byte packets of 10 counts
            // gives 80000 bytes/s.
            var secondsTransferCapacity = (int)(m_decoder.CountSampleRate * m_decoder.PacketSize / m_decoder.CountsPerPacket);
            // One twentieth of a second's data, so 80000 bytes/s gives a 4000-byte watermark.
            fifoStream.LowWatermark = secondsTransferCapacity / 20; // 50ms is just a little faster than the highest packet rate for XD
            // Holds five seconds of data: 400000 bytes, or 25000 16-byte packets, in the example
            // above.
            var buffer = new byte[secondsTransferCapacity * 5];
            var bufferCapacity = buffer.Length / m_decoder.PacketSize;
            m_decoder.Reset();
            var streamingCompleteSignal = m_protocol.StartStreaming();
            var handles = new WaitHandle[]
                               {
                                   m_wakeupEvent,
                                   fifoStream.LowWatermarkBreachedWaitHandle,
                                   streamingCompleteSignal
                               };
            try
            {
                while (!m_deactivated)
                {
                    // When several handles are signalled, WaitAny returns the lowest index, so a
                    // stop request wins over pending data. On timeout it returns
                    // WaitHandle.WaitTimeout, which neither branch handles, so the loop only
                    // rechecks m_deactivated.
                    var index = WaitHandle.WaitAny(handles, Timeout, false);
                    // Runs on every wake, timeouts included, so the error count is refreshed at
                    // least once per Timeout.
                    m_statistics.CommunicationErrors = m_protocol.StreamErrors;
                    if (index == 1)
                    {
                        long originalFifoLength = 0L;
                        Interlocked.Exchange(ref originalFifoLength, fifoStream.Length);
                        var maxFifoLength = m_statistics.MaxFifoLength;
                        if (maxFifoLength < originalFifoLength)
                        {
                            m_statistics.MaxFifoLength = originalFifoLength;
                        }
                        m_statistics.FifoLength = originalFifoLength;
                        // Integer division drops any partial packet, so its bytes stay in the FIFO
                        // until the rest arrives.
                        var packetCount = (int)(originalFifoLength / m_decoder.PacketSize);
                        // Never read more packets than the buffer holds; the remainder waits for
                        // the next wake.
                        if (packetCount > bufferCapacity)
                        {
                            packetCount = bufferCapacity;
                        }
                        // must be exact multiple of packets per read
                        var requested = packetCount * m_decoder.PacketSize;
                        var read = fifoStream.Read(buffer, 0, requested);
                        var processed = 0;
                        while (processed < read)
                        {
                            // Decode returns the offset after the packet it consumed, so each pass
                            // handles exactly one packet.
                            processed = m_decoder.Decode(buffer, processed);
                            ProcessPacket();
                        }
                    }
                    else if (index == 2)
                    {
                        // The streaming subsystem has died.
                        ProcessCommunicationsError();
                        // Ends the loop. A later Stop then skips signalling and only joins the
                        // thread.
                        m_deactivated = true;
                    }
                }
            }
            finally
            {
                // Runs however the loop ends, including when ProcessPacket throws.
                m_protocol.StopStreaming();
            }
        }

        /// <summary>
        /// Deal with communications error
        /// </summary>
        private void ProcessCommunicationsError()
        {
            m_communicationsError = true;
            // NaN passes the link failure on to the filter as a reading.
            m_channelFilter.Process(Double.NaN);
        }

        /// <summary>
        /// Cleans up after the worker thread has finished its duty.
        /// </summary>
        protected virtual void Cleanup()
        {
            m_protocol.ReceiveStream.Flush();
        }

        /// <summary>
        /// Outer service, deals with any exceptions that arise.
        /// </summary>
        private void MainService()
        {
            try
            {
                Service();
            }
            catch (Meltazo.IO.IOException ex)
            {
                Trace.WriteLine(ex.ToString());
            }
            catch (InvalidDataException ex)
            {
                // A stream configuration error ends the service and is reported as a
                // communications error.
                Trace.WriteLine(ex.ToString());
                ProcessCommunicationsError();
            }
            finally
            {
                // Runs after Service has returned or thrown, whatever the outcome.
                Cleanup();
            }
        }

        /// <summary>
        /// Processes a complete packet.
        /// </summary>
        /// <remarks>
        /// Updates the statistics and frame information.
        /// </remarks>
        protected virtual void ProcessPacket()
        {
            m_statistics.PacketsReceived++;
            if (m_decoder.DecodeErrors != XLDecodeErrors.None)
            {
                if ((m_decoder.DecodeErrors & XLDecodeErrors.TagMatchingError) != 0)
                {
                    ++m_statistics.PacketTagErrors;
                }
                if ((m_decoder.DecodeErrors & XLDecodeErrors.TagSequenceError) != 0)
                {
                    ++m_statistics.PacketSequenceErrors;
                }
                if ((m_decoder.DecodeErrors & XLDecodeErrors.SyncError) != 0)
                {
                    ++m_statistics.PacketSyncErrors;
                }
                if ((m_decoder.DecodeErrors & XLDecodeErrors.CountError) != 0)
                {
                    ++m_statistics.CountErrors;
                }
                // Throwing leaves Service through its finally block, which stops streaming.
                if ((m_decoder.DecodeErrors & XLDecodeErrors.StreamConfigurationError) != 0)
                {
                    // This error means a change in the stream configuration.  We have to
                    // terminate the service because we can not recover reliably from this error.
                    throw new InvalidDataException();
                }
            }
            // A packet can complete more than one frame, so all ready frames are drained here.
            while (m_decoder.LoadNextFrame())
            {
                m_frame = m_decoder.CurrentFrame;
                var status = m_frame.LaserStatus;
                // The filter is reset before the frame's count is passed in, so that count starts
                // the new filter state.
                if (m_frame.ResetComplete)
                {
                    m_channelFilter.ResetFilter();
                }
                m_channelFilter.Process(m_frame.NormalizedCount);
            }
        }
    }
}
