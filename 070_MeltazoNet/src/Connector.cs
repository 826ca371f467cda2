using System;
using System.IO;
using System.Net;

namespace Meltazo.Net
{
	/// <summary>
	/// Provides common functionality for establishing outgoing network connections.
	/// </summary>
	public abstract class Connector
	{
		/// <summary>
		/// The constructor accepts null, but the protected setter rejects it.
		/// </summary>
		private EndPoint m_endPoint;

		/// <summary>
		/// Initialises a new instance of the <see cref="Connector"/> class given a valid end point.
		/// </summary>
		/// <param name="ep">End point.</param>
		protected Connector(EndPoint ep)
		{
			m_endPoint = ep;
		}

		/// <summary>
		/// Begins an asynchronous connection request.
		/// </summary>
		/// <param name="callback">An <seealso cref="AsyncCallback"/> delegate that references
		/// the method to invoke when the operation is complete.</param>
		/// <param name="state">A user-defined object containing information about the accept operation.</param>
		/// <returns></returns>
		public abstract IAsyncResult BeginConnect(AsyncCallback callback, object state);

		/// <summary>
		/// Asynchronously accepts an incoming connection attempt that was started by
		/// <seealso cref="BeginConnect"/>, and returns a BufferedStream.
		/// </summary>
		/// <param name="result">An <seealso cref="IAsyncResult"/> that stores state information and any 
		/// user defined data for this asynchronous operation.</param>
		/// <returns></returns>
		public abstract Stream EndConnect(IAsyncResult result);


		/// <summary>
		/// 
		/// </summary>
		public EndPoint EndPoint
		{
			get
			{
				return m_endPoint;
			}
			protected set
			{
				if (value == null)
					throw new ArgumentNullException("value");


				m_endPoint = value;
			}
		}

		/// <summary>
		/// Blocks until a connection is available and then accepts it giving back a Stream.
		/// </summary>
		/// <returns></returns>
		public virtual Stream Connect()
		{
			// With no callback or state, this waits for the result through EndConnect.
			IAsyncResult result = BeginConnect(null, null);


			return EndConnect(result);
		}
	}
}
