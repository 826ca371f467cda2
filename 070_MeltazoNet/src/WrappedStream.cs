using System;
using System.IO;
using System.Runtime.ExceptionServices;
using System.Runtime.InteropServices;

namespace Meltazo.Net
{
	/// <summary>
	/// 
	/// </summary>
	public class WrappedStream : Stream
	{
		/// <summary>
		/// When the owner is set, disposing it takes the place of disposing the stream directly;
		/// for a serial port the stream is its BaseStream.
		/// </summary>
		private object m_owner;
		private Stream m_stream;
		private bool m_isOwned;
		private bool m_disposed;

	
		/// <summary>
		/// Initialises a new instance of the <see cref="WrappedStream"/> class given a stream reference.
		/// </summary>
		/// <param name="stream">A <see cref="Stream"/> reference.</param>
		/// <param name="isOwned"><c>true</c> if the reference is to be freed when <see cref="WrappedStream"/>
		/// is disposed; otherwise <c>false</c>.</param>
		public WrappedStream(Stream stream, [MarshalAs(UnmanagedType.U1)] bool isOwned)
		{
			// If construction fails, the base stream is disposed in the finally block so a
			// half-built object is not left behind.
			bool ok = false;

			try
			{
				// Assert arguments
				if (stream == null)
					throw new ArgumentNullException("stream");


				// Set members and owner status
				m_owner = null;
				m_stream = stream;
				m_isOwned = isOwned;


				ok = true;
			}
			finally
			{
				// Clean up in case failure to initialise
				if (!ok)
					base.Dispose(true);
			}
		}


		/// <summary>
		/// Initialises a new instance of the <see cref="WrappedStream"/> class given a stream and
		/// it's owner.
		/// </summary>
		/// <param name="stream">A <see cref="Stream"/> reference.</param>
		/// <param name="owner">The owner of <paramref name="stream"/>.</param>
		public WrappedStream(Stream stream, object owner)
		{
			// The owner may be null; the stream is still owned and disposed with this wrapper.
			bool ok = false;

			try
			{
				// Assert arguments
				if (stream == null)
					throw new ArgumentNullException("stream");


				// Set members and owner status
				m_owner = owner;
				m_stream = stream;
				m_isOwned = true;


				ok = true;
			}
			finally
			{
				// Clean up in case failure to initialise
				if (!ok)
					base.Dispose(true);
			}
		}


		/// <summary>
		/// Initialises a new instance of the <see cref="WrappedStream"/> class given a serial port reference.
		/// </summary>
		/// <param name="serialPort">A <see cref="System.IO.Ports.SerialPort"/> reference.</param>
		public WrappedStream(System.IO.Ports.SerialPort serialPort)
		{
			bool ok = false;

			try
			{
				// Assert arguments
				if (serialPort == null)
					throw new ArgumentNullException("serialPort");


				// Open port if not open
				if (!serialPort.IsOpen)
					serialPort.Open();


				// Set members and owner status
				m_owner = serialPort;
				m_stream = serialPort.BaseStream;
				m_isOwned = true;


				ok = true;
			}
			finally
			{
				// Clean up in case failure to initialise
				if (!ok)
					base.Dispose(true);
			}
		}


		/// <summary>
		/// Disposes the owner when there is one, otherwise the stream if it is owned; m_disposed
		/// then makes every member throw ObjectDisposedException.
		/// </summary>
		private void DisposeInternal()
		{
			IDisposable disposable = null;


			// Terminate the owner if there is one
			object owner = m_owner;


			if (owner != null)
			{
				disposable = owner as IDisposable;


				if (disposable != null)
					disposable.Dispose();


				// Clean up
				m_owner = null;
				// Setting this here skips the stream dispose below, because disposing the owner is
				// taken to release its stream.
				m_disposed = true;
			}


			// Terminate the stream if we own it
			if ((!m_disposed) && (m_isOwned))
			{
				disposable = m_stream;
				if (disposable != null)
				{
					disposable.Dispose();
				}
			}


			// Clean up
			m_disposed = true;
		}


		// Overridden methods /

		/// <summary>
		/// 
		/// </summary>
		/// <param name="buffer"></param>
		/// <param name="offset"></param>
		/// <param name="count"></param>
		/// <param name="callback"></param>
		/// <param name="state"></param>
		/// <returns></returns>
		public override IAsyncResult BeginRead(byte[] buffer, int offset, int count, AsyncCallback callback, object state)
		{
			// Every override checks m_disposed first, so use after Dispose throws instead of
			// reaching the inner stream.
			if (m_disposed)
				throw new ObjectDisposedException("m_stream");


			return m_stream.BeginRead(buffer, offset, count, callback, state);
		}

		/// <summary>
		/// 
		/// </summary>
		/// <param name="buffer"></param>
		/// <param name="offset"></param>
		/// <param name="count"></param>
		/// <param name="callback"></param>
		/// <param name="state"></param>
		/// <returns></returns>
		public override IAsyncResult BeginWrite(byte[] buffer, int offset, int count, AsyncCallback callback, object state)
		{
			if (m_disposed)
				throw new ObjectDisposedException("m_stream");


			return m_stream.BeginWrite(buffer, offset, count, callback, state);
		}

		/// <summary>
		/// 
		/// </summary>
		/// <param name="asyncResult"></param>
		/// <returns></returns>
		public override int EndRead(IAsyncResult asyncResult)
		{
			if (m_disposed)
				throw new ObjectDisposedException("m_stream");


			return m_stream.EndRead(asyncResult);
		}

		/// <summary>
		/// 
		/// </summary>
		/// <param name="asyncResult"></param>
		public override void EndWrite(IAsyncResult asyncResult)
		{
			if (m_disposed)
				throw new ObjectDisposedException("m_stream");


			m_stream.EndWrite(asyncResult);


			return;
		}

		/// <summary>
		/// 
		/// </summary>
		public override void Flush()
		{
			if (m_disposed)
				throw new ObjectDisposedException("m_stream");


			m_stream.Flush();
		}

		/// <summary>
		/// 
		/// </summary>
		/// <param name="buffer"></param>
		/// <param name="offset"></param>
		/// <param name="count"></param>
		/// <returns></returns>
		public override int Read(byte[] buffer, int offset, int count)
		{
			if (m_disposed)
				throw new ObjectDisposedException("m_stream");


			return m_stream.Read(buffer, offset, count);
		}

		/// <summary>
		/// 
		/// </summary>
		/// <returns></returns>
		public override int ReadByte()
		{
			if (m_disposed)
				throw new ObjectDisposedException("m_stream");


			return m_stream.ReadByte();
		}

		/// <summary>
		/// 
		/// </summary>
		/// <param name="offset"></param>
		/// <param name="origin"></param>
		/// <returns></returns>
		public override long Seek(long offset, SeekOrigin origin)
		{
			if (m_disposed)
				throw new ObjectDisposedException("m_stream");


			return m_stream.Seek(offset, origin);
		}

		/// <summary>
		/// 
		/// </summary>
		/// <param name="value"></param>
		public override void SetLength(long value)
		{
			if (m_disposed)
				throw new ObjectDisposedException("m_stream");

			
			m_stream.SetLength(value);
		}

		/// <summary>
		/// 
		/// </summary>
		/// <param name="buffer"></param>
		/// <param name="offset"></param>
		/// <param name="count"></param>
		public override void Write(byte[] buffer, int offset, int count)
		{
			if (m_disposed)
				throw new ObjectDisposedException("m_stream");


			m_stream.Write(buffer, offset, count);


			return;
		}

		/// <summary>
		/// 
		/// </summary>
		/// <param name="value"></param>
		public override void WriteByte(byte value)
		{
			if (m_disposed)
				throw new ObjectDisposedException("m_stream");


			m_stream.WriteByte(value);


			return;
		}


		// Public Properties //


		/// <summary>
		/// 
		/// </summary>
		public override bool CanRead
		{
			[return: MarshalAs(UnmanagedType.U1)]
			get
			{
				if (m_disposed)
				{
					throw new ObjectDisposedException("m_stream");
				}


				return m_stream.CanRead;
			}
		}

		/// <summary>
		/// 
		/// </summary>
		public override bool CanSeek
		{
			[return: MarshalAs(UnmanagedType.U1)]
			get
			{
				if (m_disposed)
				{
					throw new ObjectDisposedException("m_stream");
				}


				return m_stream.CanSeek;
			}
		}

		/// <summary>
		/// 
		/// </summary>
		public override bool CanTimeout
		{
			[return: MarshalAs(UnmanagedType.U1)]
			get
			{
				if (m_disposed)
				{
					throw new ObjectDisposedException("m_stream");
				}


				return m_stream.CanTimeout;
			}
		}

		/// <summary>
		/// 
		/// </summary>
		public override bool CanWrite
		{
			[return: MarshalAs(UnmanagedType.U1)]
			get
			{
				if (m_disposed)
				{
					throw new ObjectDisposedException("m_stream");
				}


				return m_stream.CanWrite;
			}
		}

		/// <summary>
		/// 
		/// </summary>
		public override long Length
		{
			get
			{
				if (m_disposed)
					throw new ObjectDisposedException("m_stream");


				return m_stream.Length;
			}
		}

		/// <summary>
		/// 
		/// </summary>
		public override long Position
		{
			get
			{
				if (m_disposed)
					throw new ObjectDisposedException("m_stream");


				return m_stream.Position;
			}
			set
			{
				if (m_disposed)
					throw new ObjectDisposedException("m_stream");


				m_stream.Position = value;
			}
		}

		/// <summary>
		/// 
		/// </summary>
		public override int ReadTimeout
		{
			get
			{
				if (m_disposed)
					throw new ObjectDisposedException("m_stream");


				return m_stream.ReadTimeout;
			}
			set
			{
				if (m_disposed)
					throw new ObjectDisposedException("m_stream");


				m_stream.ReadTimeout = value;
			}
		}

		/// <summary>
		/// 
		/// </summary>
		public override int WriteTimeout
		{
			get
			{
				if (m_disposed)
					throw new ObjectDisposedException("m_stream");


				return m_stream.WriteTimeout;
			}
			set
			{
				if (m_disposed)
					throw new ObjectDisposedException("m_stream");


				m_stream.WriteTimeout = value;
			}
		}


		// Protected //


		/// <summary>
		/// 
		/// </summary>
		/// <param name="disposing"></param>
		[HandleProcessCorruptedStateExceptions]
		protected override void Dispose([MarshalAs(UnmanagedType.U1)] bool disposing)
		{
			if (disposing)
			{
				// free managed resources
				try
				{
					// The finally block makes sure base cleanup still runs if disposing the owner
					// or stream throws.
					DisposeInternal();
				}
				finally
				{
					// Clean up in base too
					base.Dispose(true);
				}
			}
			else
			{
				// free unmanaged resources
				base.Dispose(false);
			}
		}
	}
}
