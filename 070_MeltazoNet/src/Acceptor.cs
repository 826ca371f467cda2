using System;
using System.Net;
using System.IO;
using System.Runtime.InteropServices;

namespace Meltazo.Net
{
	/// <summary>
	/// Provides common functionality for establish incoming network connections.
	/// </summary>
	public abstract class Acceptor
	{
		/// <summary>
		/// Never null: both the constructor and the setter reject null.
		/// </summary>
		private EndPoint m_endPoint;


		/// <summary>
		/// Gets a value indicating whether this instance is active.
		/// </summary>
		/// <value></value>
		public abstract bool Active { [return: MarshalAs(UnmanagedType.U1)] get; }


		/// <summary>
		/// Starts listening for incoming connections.
		/// </summary>
		public abstract void Start();


		/// <summary>
		/// Stops listening for incoming connections.
		/// </summary>
		public abstract void Stop();


		/// <summary>
		/// Begins an asynchronous operation to accept an incoming connection attempt.
		/// </summary>
		/// <param name="callback">An <seealso cref="AsyncCallback"/> delegate that references
		/// the method to invoke when the operation is complete.</param>
		/// <param name="state">A user-defined object containing information about the accept operation.</param>
		/// <returns></returns>
		public abstract IAsyncResult BeginAccept(AsyncCallback callback, object state);


		/// <summary>
		/// Asynchronously accepts an incoming connection attempt that was started by <seealso cref="BeginAccept"/>, and returns a BufferedStream.
		/// </summary>
		/// <param name="result">An IAsyncResult that stores state information and any user defined data for this asynchronous operation.</param>
		/// <returns></returns>
		public abstract Stream EndAccept(IAsyncResult result);

		/// <summary>
		/// Initialises a new instance of the <see cref="Acceptor"/> class given a valid end point.
		/// </summary>
		/// <param name="ep">End point to bind to.</param>
		protected Acceptor(EndPoint ep)
		{
			if (ep == null)
				throw new ArgumentNullException("ep");


			m_endPoint = ep;
		}


		/// <summary>
		/// 
		/// </summary>
		public EndPoint LocalEndPoint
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
		/// Blocks until a connection is available and then accepts it giving back a BufferedStream.
		/// </summary>
		/// <returns></returns>
		public virtual Stream Accept()
		{
			// With no callback or state, this blocks in EndAccept until a connection arrives.
			IAsyncResult result = BeginAccept(null, null);


			return EndAccept(result);
		}
	}
}
