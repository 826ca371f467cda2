/*
 * Copies raw launch and receiver bytes into two compressed parts of an Open Packaging Conventions
 * package, one part for each stream. The path constructor creates the package and opens both part
 * streams. RecordLaunch and RecordReceiver append bytes exactly as given, with no framing. Dispose
 * flushes both streams and closes the package. The shared NullRecorder instance, built through the
 * protected constructor, stands in when nothing should be written.
 */
namespace Meltazo.Calibration.Jalvifen.Models.XM60
{
    using System;
    using System.Diagnostics.CodeAnalysis;
    using System.IO;
    using System.IO.Packaging;

    public class Recorder : IDisposable
    {
        private Stream m_receiverLog;

        private Stream m_launchLog;

        private Package m_currentPackage;

        private bool disposed;

        /// <summary>
        /// A single shared instance, so disposing it only sets its disposed flag; its package field
        /// stays null.
        /// </summary>
        [SuppressMessage("Microsoft.Usage", "CA2211:NonConstantFieldsShouldNotBeVisible")]
        public static Recorder NullRecorder = new NullRecorder();

        /// <summary>
        /// Initializes a new instance of the <see cref="Recorder"/> class.
        /// </summary>
        /// <param name="path">The path.</param>
        public Recorder(string path)
        {
            Guard.ArgumentNotNullOrEmpty(path, "path");

            // FileMode.Create replaces any existing file at the path.
            m_currentPackage = Package.Open(path, FileMode.Create);
            PackagePart receiverPart = m_currentPackage.CreatePart(new Uri("/Receiver.bin", UriKind.Relative), "application/octet-stream", CompressionOption.Normal);
            PackagePart launchPart = m_currentPackage.CreatePart(new Uri("/Launch.bin", UriKind.Relative), "application/octet-stream", CompressionOption.Normal);

            m_receiverLog = receiverPart.GetStream();
            m_launchLog = launchPart.GetStream();
        }

        /// <summary>
        /// Leaves every stream null, so a subclass built through it must override both record
        /// methods.
        /// </summary>
        protected Recorder()
        {
        }

        public virtual void RecordLaunch(byte[] rawBuffer, int offset, int count)
        {
            m_launchLog.Write(rawBuffer, offset, count);
        }

        public virtual void RecordReceiver(byte[] rawBuffer, int offset, int count)
        {
            m_receiverLog.Write(rawBuffer, offset, count);
        }

        public void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
        }

        protected virtual void Dispose(bool disposing)
        {
            if (!disposed)
            {
                disposed = true;
                // The null check lets instances built by the protected constructor be disposed
                // without touching any stream.
                if (disposing && m_currentPackage != null)
                {
                    m_receiverLog.Flush();
                    m_launchLog.Flush();
                    m_currentPackage.Flush();
                    m_currentPackage.Close();
                }
            }
        }
    }
}
