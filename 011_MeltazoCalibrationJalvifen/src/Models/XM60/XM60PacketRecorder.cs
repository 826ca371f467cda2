/*
 * Writes decoded launch and receiver packets as text rows into two compressed CSV parts of a
 * package file. The path constructor opens the package, wraps each part stream in a StreamWriter
 * and writes one heading row per part. Each Record overload then appends one row per packet under
 * a shared lock and flushes its writer. Separators and numbers follow the current culture. Dispose
 * takes the same lock, so it waits for any Record in progress before closing the writers and the
 * package.
 */
namespace Meltazo.Calibration.Jalvifen.Models.XM60
{
    using System;
    using System.Diagnostics.CodeAnalysis;
    using System.Globalization;
    using System.IO;
    using System.IO.Packaging;
    using System.Text;

    using Meltazo.Calibration.Devices.XM;

    public class XM60PacketRecorder : IDisposable
    {
        #region Fields

        /// <summary>
        /// Column separator taken from the culture's list separator rather than a fixed comma; the
        /// field initializer reads it once, when the instance is built.
        /// </summary>
        private string Comma = CultureInfo.CurrentCulture.TextInfo.ListSeparator;

        /// <summary>
        /// Created by the protected constructor, which the path constructor chains to, so every
        /// instance, the null subclass included, has a lock object.
        /// </summary>
        private object m_syncObject;

        private Stream m_receiverLog;

        private Stream m_launchLog;

        /// <summary>
        /// Stays null for instances built through the protected constructor, and Dispose relies on
        /// that to skip closing.
        /// </summary>
        private Package m_currentPackage;

        private StreamWriter m_receiverSw;

        private StreamWriter m_launchSw;

        private bool disposed;

        [SuppressMessage("Microsoft.Usage", "CA2211:NonConstantFieldsShouldNotBeVisible")]
        public static XM60PacketRecorder NullRecorder = new NullXM60PacketRecorder();
        #endregion Fields

        #region Methods

        /// <summary>
        /// Initializes a new instance of the <see cref="XM60PacketRecorder"/> class.
        /// </summary>
        /// <param name="path">The path.</param>
        public XM60PacketRecorder(string path) : this()
        {
            Guard.ArgumentNotNullOrEmpty(path, "path");

            // Package.Open with FileMode.Create overwrites any file already at the path.
            m_currentPackage = Package.Open(path, FileMode.Create);
            PackagePart receiverPart = m_currentPackage.CreatePart(new Uri("/Receiver.csv", UriKind.Relative), "text/plain", CompressionOption.Normal);
            PackagePart launchPart = m_currentPackage.CreatePart(new Uri("/Launch.csv", UriKind.Relative), "text/plain", CompressionOption.Normal);

            m_receiverLog = receiverPart.GetStream();
            // The StreamWriter buffers text, so nothing reaches the part stream until a Flush in
            // Record or the disposal in Dispose.
            m_receiverSw = new StreamWriter(m_receiverLog);
            m_launchLog = launchPart.GetStream();
            m_launchSw = new StreamWriter(m_launchLog);

            // The heading rows go first so that each part begins with its column names; the parts
            // are independent, so the order of these two calls does not matter.
            PopulateLaunchHeadings();
            PopulateReceiverHeadings();
        }

        /// <summary>
        /// Fourteen names, each followed by the separator except the last, in the same order as the
        /// columns Record(ReceiverPacket[], ...) writes; adding or moving a field there needs the
        /// same change here.
        /// </summary>
        private void PopulateReceiverHeadings()
        {
            StringBuilder builder = new StringBuilder();
            builder.AppendFormat(CultureInfo.CurrentCulture, "X1{0}", Comma);
            builder.AppendFormat(CultureInfo.CurrentCulture, "X2{0}", Comma);
            builder.AppendFormat(CultureInfo.CurrentCulture, "Y1{0}", Comma);
            builder.AppendFormat(CultureInfo.CurrentCulture, "Y2{0}", Comma);
            builder.AppendFormat(CultureInfo.CurrentCulture, "I1{0}", Comma);
            builder.AppendFormat(CultureInfo.CurrentCulture, "I2{0}", Comma);
            builder.AppendFormat(CultureInfo.CurrentCulture, "Roll{0}", Comma);
            builder.AppendFormat(CultureInfo.CurrentCulture, "IPreGain{0}", Comma);
            builder.AppendFormat(CultureInfo.CurrentCulture, "BatteryLevel{0}", Comma);
            builder.AppendFormat(CultureInfo.CurrentCulture, "Scaler{0}", Comma);
            builder.AppendFormat(CultureInfo.CurrentCulture, "Temperature{0}", Comma);
            builder.AppendFormat(CultureInfo.CurrentCulture, "SyncCount{0}", Comma);
            builder.AppendFormat(CultureInfo.CurrentCulture, "Status{0}", Comma);
            builder.AppendFormat(CultureInfo.CurrentCulture, "BatteryStatus");
            m_receiverSw.WriteLine(builder.ToString());
        }

        /// <summary>
        /// Twelve names in the same order as the columns Record(LaunchPacket[], ...) writes; the
        /// two must change together.
        /// </summary>
        private void PopulateLaunchHeadings()
        {
            StringBuilder builder = new StringBuilder();
            builder.AppendFormat(CultureInfo.CurrentCulture, "AngleA{0}", Comma);
            builder.AppendFormat(CultureInfo.CurrentCulture, "MagnitudeA{0}", Comma);
            builder.AppendFormat(CultureInfo.CurrentCulture, "CountA{0}", Comma);
            builder.AppendFormat(CultureInfo.CurrentCulture, "AngleB{0}", Comma);
            builder.AppendFormat(CultureInfo.CurrentCulture, "MagnitudeB{0}", Comma);
            builder.AppendFormat(CultureInfo.CurrentCulture, "CountB{0}", Comma);
            builder.AppendFormat(CultureInfo.CurrentCulture, "AngleC{0}", Comma);
            builder.AppendFormat(CultureInfo.CurrentCulture, "MagnitudeC{0}", Comma);
            builder.AppendFormat(CultureInfo.CurrentCulture, "CountC{0}", Comma);
            builder.AppendFormat(CultureInfo.CurrentCulture, "SyncCount{0}", Comma);
            builder.AppendFormat(CultureInfo.CurrentCulture, "Temperature{0}", Comma);
            builder.AppendFormat(CultureInfo.CurrentCulture, "Status");
            m_launchSw.WriteLine(builder.ToString());
        }

        /// <summary>
        /// Only creates the lock; the writers and the package stay null, so subclasses built
        /// through this constructor must override both Record methods.
        /// </summary>
        protected XM60PacketRecorder()
        {
            m_syncObject = new object();
        }

        [SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods", MessageId = "0")]
        public virtual void Record(LaunchPacket[] buffer, int offset, int count)
        {
            Guard.BufferArgumentInvalid<LaunchPacket>(buffer, offset, count);

            // The lock serializes this overload with the receiver overload and with Dispose, so
            // lines from concurrent callers never mix and the writer is not closed partway through
            // a batch.
            lock (m_syncObject)
            {
                // The loop runs from offset up to offset + count. With offset 2 and count 5, rows 2
                // to 6 are written. When count is zero, nothing is written, but the writer is still
                // flushed.
                for (int i = offset; i < offset + count; ++i)
                {
                    LaunchPacket packet = buffer[i];

                    // With ',' as separator, eleven values each end in ',' and the status closes
                    // the row, giving twelve fields.
                    StringBuilder builder = new StringBuilder();
                    builder.AppendFormat(CultureInfo.CurrentCulture, "{0}{1}", packet.AngleA, Comma);
                    builder.AppendFormat(CultureInfo.CurrentCulture, "{0}{1}", packet.MagnitudeA, Comma);
                    builder.AppendFormat(CultureInfo.CurrentCulture, "{0}{1}", packet.CountA, Comma);
                    builder.AppendFormat(CultureInfo.CurrentCulture, "{0}{1}", packet.AngleB, Comma);
                    builder.AppendFormat(CultureInfo.CurrentCulture, "{0}{1}", packet.MagnitudeB, Comma);
                    builder.AppendFormat(CultureInfo.CurrentCulture, "{0}{1}", packet.CountB, Comma);
                    builder.AppendFormat(CultureInfo.CurrentCulture, "{0}{1}", packet.AngleC, Comma);
                    builder.AppendFormat(CultureInfo.CurrentCulture, "{0}{1}", packet.MagnitudeC, Comma);
                    builder.AppendFormat(CultureInfo.CurrentCulture, "{0}{1}", packet.CountC, Comma);
                    builder.AppendFormat(CultureInfo.CurrentCulture, "{0}{1}", packet.SyncCount, Comma);
                    builder.AppendFormat(CultureInfo.CurrentCulture, "{0}{1}", packet.Temperature, Comma);
                    // Status is written as its ToString text with no trailing separator, which
                    // ends the row.
                    builder.Append(packet.Status.ToString());

                    m_launchSw.WriteLine(builder.ToString());
                }

                // A single flush per call moves the whole batch from the writer's buffer into the
                // part stream.
                m_launchSw.Flush();
            }
        }

        [SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods", MessageId = "0")]
        public virtual void Record(ReceiverPacket[] buffer, int offset, int count)
        {
            Guard.BufferArgumentInvalid<ReceiverPacket>(buffer, offset, count);

            // Same lock as the launch overload, so the two overloads and Dispose never run at
            // once.
            lock (m_syncObject)
            {
                for (int i = offset; i < offset + count; ++i)
                {
                    ReceiverPacket packet = buffer[i];

                    StringBuilder builder = new StringBuilder();
                    builder.AppendFormat(CultureInfo.CurrentCulture, "{0}{1}", packet.X1, Comma);
                    builder.AppendFormat(CultureInfo.CurrentCulture, "{0}{1}", packet.X2, Comma);
                    builder.AppendFormat(CultureInfo.CurrentCulture, "{0}{1}", packet.Y1, Comma);
                    builder.AppendFormat(CultureInfo.CurrentCulture, "{0}{1}", packet.Y2, Comma);
                    builder.AppendFormat(CultureInfo.CurrentCulture, "{0}{1}", packet.I1, Comma);
                    builder.AppendFormat(CultureInfo.CurrentCulture, "{0}{1}", packet.I2, Comma);
                    builder.AppendFormat(CultureInfo.CurrentCulture, "{0}{1}", packet.Roll, Comma);
                    builder.AppendFormat(CultureInfo.CurrentCulture, "{0}{1}", packet.IPreGain, Comma);
                    builder.AppendFormat(CultureInfo.CurrentCulture, "{0}{1}", packet.BatteryLevel, Comma);
                    builder.AppendFormat(CultureInfo.CurrentCulture, "{0}{1}", packet.Scaler, Comma);
                    builder.AppendFormat(CultureInfo.CurrentCulture, "{0}{1}", packet.Temperature, Comma);
                    builder.AppendFormat(CultureInfo.CurrentCulture, "{0}{1}", packet.SyncCount, Comma);
                    // Any ', ' in the status text, as a combined flags enum value prints it, is
                    // replaced with '|' so the status stays in one column when the separator is a
                    // comma; for example, 'A, B' becomes 'A|B'.
                    builder.AppendFormat(CultureInfo.CurrentCulture, "{0}{1}", packet.Status.ToString().Replace(", ", "|"), Comma);
                    // Battery status ends the row with no separator, giving fourteen fields to
                    // match the headings.
                    builder.Append(packet.BatteryStatus.ToString());

                    m_receiverSw.WriteLine(builder.ToString());
                }

                m_receiverSw.Flush();
            }
        }

        #endregion Methods

        #region IDisposable Members

        public void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
        }

        #endregion

        /// <summary>
        /// The instance is marked disposed before any work, so a second call returns at once even
        /// if the first threw midway.
        /// </summary>
        protected virtual void Dispose(bool disposing)
        {
            if (!disposed)
            {
                disposed = true;
                if (disposing)
                {
                    // Taking the record lock means a batch already being written finishes before
                    // its writer is closed.
                    lock (m_syncObject)
                    {
                        if (m_currentPackage != null)
                        {
                            // The raw part streams are flushed first. Each StreamWriter is then
                            // disposed, which writes its remaining buffered text and closes its
                            // part stream. Only after that is the package flushed and closed.
                            m_receiverLog.Flush();
                            m_launchLog.Flush();
                            m_launchSw.Dispose();
                            m_receiverSw.Dispose();
                            m_currentPackage.Flush();
                            m_currentPackage.Close();
                        }
                    }
                }
            }
        }
    }
}
