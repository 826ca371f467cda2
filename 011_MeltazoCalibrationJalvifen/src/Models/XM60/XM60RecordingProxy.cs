/*
 * Proxy that decodes like its base and also copies each raw launch and receiver buffer it
 * processes into a Recorder. The test-started and test-ended events swap m_recorder between a new
 * file-backed Recorder and the shared NullRecorder. A lock covers those swaps and the record
 * calls. Close removes both subscriptions and disposes the current recorder.
 */
namespace Meltazo.Calibration.Jalvifen.Models.XM60
{
    using System;
    using System.Diagnostics;
    using System.Diagnostics.CodeAnalysis;
    using System.Globalization;
    using System.IO;
    using System.IO.Packaging;

    using Microsoft.Practices.Prism.PubSubEvents;

    using Meltazo.Calibration.Devices.XM;
    using Meltazo.Calibration.Jalvifen.Infrastructure;
    using Meltazo.IO.Usb;

    /// <summary>
    /// Specialisation of the XM60Proxy to allow recording.
    /// </summary>
    public class XM60RecordingProxy
        : XM60Proxy
    {
        private object m_syncObject;

        private IEventAggregator m_eventAggregator;

        private bool disposed;

        /// <summary>
        /// Starts as the shared do-nothing recorder, so the record calls need no null check before
        /// the first test starts.
        /// </summary>
        [SuppressMessage("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")]
        private Recorder m_recorder = Recorder.NullRecorder;

        [SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods", MessageId = "2")]
        public XM60RecordingProxy(string path, BasePipeFactory pipeFactory, IEventAggregator eventAggregator)
            : base(path, pipeFactory)
        {
            Guard.ArgumentNotNull(eventAggregator, "eventAggregator");
            m_syncObject = new object();
            m_eventAggregator = eventAggregator;

            m_eventAggregator.GetEvent<TestStartedEvent>().Subscribe(TestStarting);
            m_eventAggregator.GetEvent<TestEndedEvent>().Subscribe(TestFinished);
        }

        /// <summary>
        /// Disposes the current recorder, which closes its package, then falls back to the null
        /// recorder; doing both under the lock keeps a decoding thread from writing into the
        /// disposed one.
        /// </summary>
        private void TestFinished(EventArgs obj)
        {
            lock (m_syncObject)
            {
                m_recorder.Dispose();
                m_recorder = Recorder.NullRecorder;
            }
        }

        private void TestStarting(EventArgs obj)
        {
            Trace.WriteLine("TestStarting -> Creating new Recorder");

            // CreateDirectory does nothing when the folder already exists.
            string folder = Environment.GetFolderPath(Environment.SpecialFolder.CommonDocuments) + @"\Meltazo Carto\";
            Directory.CreateDirectory(folder);

            // The name is the local start time, formatted as yyyyMMdd-HHmmss with the invariant
            // culture, followed by '.xm60'.
            string filePath = folder + DateTime.Now.ToString("yyyyMMdd-HHmmss", CultureInfo.InvariantCulture) + ".xm60";

            lock (m_syncObject)
            {
                m_recorder = new Recorder(filePath);
            }
        }

        protected override int ProcessLaunch(byte[] rawBuffer, int offset, int count, LaunchPacket[] buffer)
        {
            // The base decodes first; the raw bytes are then recorded as received, whatever the
            // base returned.
            int returnValue = base.ProcessLaunch(rawBuffer, offset, count, buffer);

            lock (m_syncObject)
            {
                m_recorder.RecordLaunch(rawBuffer, offset, count);
            }

            return returnValue;
        }

        protected override int ProcessReceiver(byte[] rawBuffer, int offset, int count, ReceiverPacket[] buffer)
        {
            int returnValue = base.ProcessReceiver(rawBuffer, offset, count, buffer);

            lock (m_syncObject)
            {
                m_recorder.RecordReceiver(rawBuffer, offset, count);
            }

            return returnValue;
        }

        /// <summary>
        /// Unsubscribing before disposal means no later test event swaps a new recorder into this
        /// closed proxy.
        /// </summary>
        public override void Close()
        {
            m_eventAggregator.GetEvent<TestStartedEvent>().Unsubscribe(TestStarting);
            m_eventAggregator.GetEvent<TestEndedEvent>().Unsubscribe(TestFinished);
            m_recorder.Dispose();

            base.Close();
        }

        [SuppressMessage("Microsoft.Usage", "CA2213:DisposableFieldsShouldBeDisposed", MessageId = "m_recorder")]
        protected override void Dispose(bool disposing)
        {
            // The flag means this path calls Close at most once before the base disposal.
            if (!disposed)
            {
                disposed = true;
                Close();
            }

            base.Dispose(disposing);
        }
    }
}
