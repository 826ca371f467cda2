using System;
using System.IO;
using System.Runtime.Serialization;

namespace Meltazo.Net
{
	/// <summary>
	/// Represents an error that occurs when working with networks.
	/// </summary>
	[Serializable]
	public class NetworkException : IOException
	{
		/// <summary>
		/// Initializes a new instance of the <see cref="NetworkException"/> class with serialized data.
		/// </summary>
		/// <param name="info">Serialized data.</param>
		/// <param name="context">The context of the serialized data.</param>
		protected NetworkException(SerializationInfo info, StreamingContext context)
			: base(info, context)
		{
		}

		/// <summary>
		/// Initializes a new instance of the <see cref="NetworkException"/> class with a driver specific
		/// message and an exception that caused it to be thrown.
		/// </summary>
		/// <param name="message">A message.</param>
		/// <param name="innerException">An exception that caused the instance to be fired.</param>
		public NetworkException(String message, Exception innerException)
			: base(message, innerException)
		{
		}

		/// <summary>
		/// Initializes a new instance of the <see cref="NetworkException"/> class with a driver specific
		/// message.
		/// </summary>
		/// <param name="message">A message.</param>
		public NetworkException(String message)
			: base(message)
		{
		}

		/// <summary>
		/// Initializes a new instance of the <see cref="NetworkException"/> class.
		/// </summary>
		public NetworkException()
		{
		}
	}
}
