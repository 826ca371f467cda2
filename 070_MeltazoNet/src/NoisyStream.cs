using System;
using System.IO;
using System.Runtime.InteropServices;

namespace Meltazo.Net
{
	/// <summary>
	/// 
	/// </summary>
	public partial class NoisyStream : WrappedStream
	{
		/// <summary>
		/// Noise is off for both directions until enabled, even when the probability is above zero.
		/// </summary>
		private bool m_writeEnabled;
		private bool m_readEnabled;
        private double m_probability;
        private Random m_random;
        
        
        /// <summary>
		/// Initialises a new instance of the <see cref="NoisyStream"/> class given a
		/// <see cref="Stream"/> and the probability of bit errors.
		/// </summary>
		/// <param name="stream">Data stream.</param>
		/// <param name="probabilityOfBitError">Probability of bit error.</param>
        public NoisyStream(Stream stream, double probabilityOfBitError)
            : base(stream, null)
		{
			// If Initialize rejects the probability, the object disposes itself, which also
			// disposes the wrapped stream because the base constructor marks it as owned.
			bool ok = false;

			try
			{
				Initialize(probabilityOfBitError);
				ok = true;
			}
			finally
			{
				// Clean up in case failure to initialise
				if (!ok)
					Dispose(true);
			}
        }


		/// <summary>
		/// Initialises a new instance of the <see cref="NoisyStream"/> class given a
		/// <see cref="Stream"/> reference.
		/// </summary>
		/// <param name="stream">Data stream.</param>
		public NoisyStream(Stream stream)
			: base(stream, null)
		{
			bool ok = false;

			try
			{
				Initialize(0);
				ok = true;
			}
			finally
			{
				// Clean up in case failure to initialise
				if (!ok)
					Dispose(true);
			}
		}


		private void Initialize(double probabilityOfBitError)
		{
			// Make sure probability makes sense
			if (probabilityOfBitError < 0 || probabilityOfBitError > 1)
				throw new ArgumentOutOfRangeException("probabilityOfBitError");


			// Set the probability of bit errors
			m_probability = probabilityOfBitError;


			// Set random number generation
			DateTime date = System.DateTime.Now;
			// The seed ranges from 0 to 3599+999; instances created within the same second and
			// millisecond get the same noise sequence.
			int seed = (date.Second * 60) + date.Millisecond;
			m_random = new Random(seed);
		}


	
		// Overriden methods //

		/// <summary>
		/// 
		/// </summary>
		/// <param name="buffer"></param>
		/// <param name="offset"></param>
		/// <param name="count"></param>
		/// <returns></returns>
		public override int Read(byte[] buffer, int offset, int count)
		{
			// Let parent do the final reading
			int result = base.Read(buffer, offset, count);


			// Add noise if enabled
			if (m_readEnabled)
				AddNoise(buffer, offset, result);


			// Noise is applied only to the bytes actually read, not to the whole count that was
			// requested.
			return result;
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
		public override IAsyncResult BeginRead(byte[] buffer, int offset, int count, AsyncCallback callback, object state)
		{
			// Create a wrapper around the provided callback and state so we can inject our
			// own callback which will be executed instead, assuming the user managed to
			// succesfully wait for the end of the async operation

			// Create the internal async result
			var internalAr = new WrappedAsyncResult(new LocalState(buffer, offset), callback, state);

			// Create the user-facing result, where the completion callback is injected, internally
			var userAr = base.BeginRead(buffer, offset, count, ReadCompleted, internalAr);


			// Use this so we can be sure that the internal result gets set to the internal async result
			internalAr.EnsureInitialized(userAr);


			// Return the wrapper's result
			return internalAr;
		}

		/// <summary>
		/// 
		/// </summary>
		/// <param name="asyncResult"></param>
		/// <returns></returns>
		public override int EndRead(IAsyncResult asyncResult)
		{
			// Only results returned by this class's BeginRead are accepted here.
			if (asyncResult == null)
				throw new ArgumentNullException("result");


			// Convert the API from the WrappedAsyncResult to the intended type
			WrappedAsyncResult wrappedResult;
			if ((wrappedResult = asyncResult as WrappedAsyncResult) == null)
				throw new ArgumentException("Unable to cast argument to expected type.", "result");


			// Create state holder
			LocalState readBufferState;


			// Complete the underlying async read operation
			int retval = base.EndRead(wrappedResult.InternalAsyncResult);


			// Add noise if enabled
			if (m_readEnabled)
			{
				// The buffer and offset saved at BeginRead are needed because EndRead itself
				// receives no buffer.
				readBufferState = wrappedResult.LocalState as LocalState;
				AddNoise(readBufferState.Buffer, readBufferState.Offset, retval);
			}


			return retval;
		}

		/// <summary>
		/// 
		/// </summary>
		/// <param name="buffer"></param>
		/// <param name="offset"></param>
		/// <param name="count"></param>
		public override void Write(byte[] buffer, int offset, int count)
		{
			byte[] writeBuffer;


			// Validate input parameters

			if (buffer == null)
				throw new ArgumentNullException("buffer");
			// These checks match Stream.Write's contract so bad arguments fail before any copy is
			// made.
			if (offset < 0 || (offset > buffer.Length))
				throw new ArgumentOutOfRangeException("offset");
			if (count < 0 || (count > (buffer.Length - offset)))
				throw new ArgumentOutOfRangeException("count");


			// Make sure we can write to stream 
			if (!this.CanWrite)
				throw new InvalidOperationException("readonlystream");


			// Check if we need to corrupt the data to simulate noise
			if (m_writeEnabled)
			{
				// The noise goes into a copy, so the caller's buffer is never changed by a write.
				writeBuffer = new byte[count];
				System.Buffer.BlockCopy(buffer, offset, writeBuffer, 0, count);
				AddNoise(writeBuffer, 0, count);
				base.Write(writeBuffer, 0, count);
			}
			else
			{
				// Write data to base stream
				base.Write(buffer, offset, count);
			}


			return;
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
			// Check if we need to corrupt the data to simulate noise
			if (m_writeEnabled)
			{
				// Copy over the buffer and inject noise there
				byte[] writeBuffer = new byte[count];
				// No argument checks are made here before the copy, so bad values fail in
				// BlockCopy.
				System.Buffer.BlockCopy(buffer, offset, writeBuffer, 0, count);
				offset = 0;
				AddNoise(writeBuffer, 0, count);
				buffer = writeBuffer;
			}


			// Let parent handle the rest
			return base.BeginWrite(buffer, offset, count, callback, state);
		}

		/// <summary>
		/// 
		/// </summary>
		/// <param name="asyncResult"></param>
		public override void EndWrite(IAsyncResult asyncResult)
		{
			// Simply call parent but with the wrapped result
			base.EndWrite(asyncResult);


			return;
		}


		private static void ReadCompleted(IAsyncResult result)
		{
			// The internal result may not yet be stored by BeginRead when this callback runs
			// synchronously, so it is stored here too; EnsureInitialized accepts the same value
			// twice.
			WrappedAsyncResult wrappedResult = result.AsyncState as WrappedAsyncResult;


			// Only execute if the user provided a callback
			if (!ReferenceEquals(wrappedResult, null) && wrappedResult.UserCallback != null)
			{
				// Use this so we can be sure that the internal result gets set to the internal async result
				wrappedResult.EnsureInitialized(result);


				wrappedResult.UserCallback(wrappedResult);
			}
		}

		/// <summary>
		/// 
		/// </summary>
		public bool NoisyWriteEnabled
		{
			[return: MarshalAs(UnmanagedType.U1)]
			get
			{
				return m_writeEnabled;
			}
			[param: MarshalAs(UnmanagedType.U1)]
			set
			{
				m_writeEnabled = value;
			}
		}

		/// <summary>
		/// 
		/// </summary>
		public bool NoisyReadEnabled
		{
			[return: MarshalAs(UnmanagedType.U1)]
			get
			{
				return m_readEnabled;
			}
			[param: MarshalAs(UnmanagedType.U1)]
			set
			{
				m_readEnabled = value;
			}
		}

		/// <summary>
		/// 
		/// </summary>
		public double ProbabilityOfBitError
		{
			get
			{
				return m_probability;
			}
			set
			{
				// Make sure probability makes sense
				if (value < 0 || value > 1)
					throw new ArgumentOutOfRangeException("value");


				// Update probability
				m_probability = value;
			}
		}
	}
}
