using System;
using System.IO;

namespace Meltazo.IO
{
    /// <summary>
    /// Ties an abstract class to the internals of <see cref="ActiveBinaryReader"/> in order to
    /// provide base functionality for a platform specific binary protocol.
    /// </summary>
    /// <typeparam name="T">The domain message to be emitted to subscribers.</typeparam>
    public abstract class BaseAsyncReceiver<T> : IDisposable
    {
        #region Fields
        private ActiveBinaryReader m_reader;
        /// <summary>
        /// Tracks where the current message stands so a partly received message resumes at the
        /// right stage when more bytes arrive.
        /// </summary>
        private ReceiverStates m_state;
        #endregion

        #region ReceiverStates
        /// <summary>
        /// Defines the different receiving states possible.
        /// </summary>
        protected enum ReceiverStates
        {
            None = 0,
            ReadingMessageHeader = 1,
            ReadingMessageBody = 2
        }
        #endregion

        #region Constructor
        /// <summary>
        /// Initializes a new instance of an <see cref="ActiveBinaryReader"/> using the 
        /// supplied <paramref name="stream"/>.
        /// </summary>
        /// <param name="stream">The stream to be read from.</param>
        public BaseAsyncReceiver(Stream stream)
        {
            m_reader = new ActiveBinaryReader(stream);
            m_reader.DataAvailable += DataAvailable;
            m_reader.ErrorOccurred += ReaderErrorOccurred;
        }
        #endregion        

        #region Events
        /// <summary>
        /// Occurs when an error is detected on the <see cref="BaseAsyncReceiver{T}"/> stream.
        /// </summary>
        public event EventHandler<ErrorEventArgs> ErrorOccurred;
        #endregion

        #region Methods
        /// <summary>
        /// Converts the recently read bytes into an instance of type <typeparamref name="T"/>.
        /// </summary>
        /// <returns>The message received.</returns>
        protected abstract T Unmarshal();

        /// <summary>
        /// Processes the recently received message.
        /// </summary>
        /// <param name="msg">The message read.</param>
        protected abstract void HandleMessage(T msg);

        /// <summary>
        /// Commences reading bytes from the underlying stream.
        /// </summary>
        /// <param name="bufferSize">The number of bytes to buffer.</param>
        /// <exception cref="System.ArgumentOutOfRangeException"><c>bufferSize</c> is not positive.</exception>
        public void StartReceiving(int bufferSize)
        {
            if (bufferSize <= 0)
            {
                throw new ArgumentOutOfRangeException();
            }

            // Reset before reading starts, so a restart always begins on a header.
            m_state = ReceiverStates.ReadingMessageHeader;
            m_reader.StartReading(bufferSize);
        }

        /// <summary>
        /// Finishes reading bytes from the underlying stream.
        /// </summary>
        public void Close()
        {
            Dispose(true);
        }

        /// <summary>
        /// Gets a binary reader to read the underlying stream.
        /// </summary>
        protected ActiveBinaryReader Reader
        {
            get { return m_reader; }
        }

        /// <summary>
        /// Tries to read protocol specific header information from the stream before the body of the message.
        /// </summary>
        /// <returns><c>true</c> if the header was successfully read; otherwise <c>false</c></returns>
        protected virtual bool ReadMessageHeader()
        {
            throw new NotSupportedException();
        }

        /// <summary>
        /// Tries to read protocol specific body information from the stream where the body of the message typically
        /// resides.
        /// </summary>
        /// <returns><c>true</c> if the body was successfully read; otherwise <c>false</c>.</returns>
        protected virtual bool ReadMessageBody()
        {
            throw new NotSupportedException();
        }

        /// <summary>
        /// Tries to orchestrate the overall reading of a message from the stream.
        /// </summary>
        /// <returns><c>true</c> if the overall message was succesfully read; otherwise <c>false</c>.</returns>
        protected virtual bool ReadMessage()
        {
            var temp = false;
            // The header and body are tried in the same call, so a message whose bytes are all
            // buffered is read in one pass; otherwise the state is kept until more data arrives.
            if ((m_state == ReceiverStates.ReadingMessageHeader) && ReadMessageHeader())
            {
                m_state = ReceiverStates.ReadingMessageBody;
            }

            if ((m_state == ReceiverStates.ReadingMessageBody) && ReadMessageBody())
            {
                temp = true;
                // Returns to header reading only once the body is complete, ready for the next
                // message.
                m_state = ReceiverStates.ReadingMessageHeader;
            }

            return temp;
        }
        #endregion

        #region Helpers
        /// <summary>
        /// Runs on the reader's I/O thread; exceptions from the subclass are reported through
        /// ErrorOccurred so they do not escape into the read loop.
        /// </summary>
        private void DataAvailable(object sender, EventArgs e)
        {
            try
            {
                DataAvailable();
            }
            catch (Exception x)
            {
                HandleError(new ErrorEventArgs(x));
            }
        }

        private void ReaderErrorOccurred(object sender, ErrorEventArgs e)
        {
            HandleError(e);
        }

        private void DataAvailable()
        {
            // Decodes every complete message now buffered, because a single chunk can hold several
            // messages or only part of one.
            while (ReadMessage())
            {
                var template = Unmarshal();
                HandleMessage(template);
            }
        }

        private void HandleError(ErrorEventArgs e)
        {
            var temp = this.ErrorOccurred;
            if (temp is not null)
            {
                temp(this, e);
            }
        }
        #endregion

        #region IDisposable Members
        /// <summary>
        /// Releases the resources associated with this instance.
        /// </summary>
        public void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
        }

        /// <summary>
        /// Releases unmanaged and - optionally - managed resources.
        /// </summary>
        /// <param name="disposing"><c>true</c> to releases both managed and unmanaged resources; <c>false</c> to releases only unmanaged resources.</param>
        protected virtual void Dispose(bool disposing)
        {
            // Handlers are detached before closing so no events reach a disposed receiver.
            if (disposing && (m_reader is not null))
            {
                m_reader.DataAvailable -= DataAvailable;
                m_reader.ErrorOccurred -= ReaderErrorOccurred;
                m_reader.Close();
            }
        }
        #endregion
    }
}
