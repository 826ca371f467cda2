namespace Meltazo.Calibration.Jalvifen.Models.TestRunner
{
	using System;
	using System.Runtime.Serialization;

	/// <summary>
	/// An exception class used to report 'required by design' failures, where a test fails deliberately.
	/// </summary>
	[Serializable]
	public class TestFailedException : Exception
	{
		/// <summary>
		/// Initialises a new instance of the <see cref="TestFailedException"/> class.
		/// </summary>
		public TestFailedException()
		{
		}

		/// <summary>
		/// Initialises a new instance of the <see cref="TestFailedException"/> class.
		/// </summary>
		/// <param name="message">The message.</param>
		public TestFailedException(string message)
			: base(message)
		{
		}

		/// <summary>
		/// Initialises a new instance of the <see cref="TestFailedException"/> class.
		/// </summary>
		/// <param name="message">The message.</param>
		/// <param name="inner">The inner exception.</param>
		public TestFailedException(string message, Exception inner)
			: base(message, inner)
		{
		}

		/// <summary>
		/// Initialises a new instance of the <see cref="TestFailedException"/> class.
		/// </summary>
		/// <param name="info">The serialization information.</param>
		/// <param name="context">The streaming context.</param>
		protected TestFailedException(SerializationInfo info, StreamingContext context)
			: base(info, context)
		{
		}
	}
}
