using Meltazo.IO.ChannelFilters;
using System;
using System.IO;


namespace Meltazo.IO.ChannelDecorators {
	/// <summary>
	/// A simple channel decorator that sends the output to a text writer.
	/// </summary>
	public class TextWriterDecorator : ChannelDecorator {
		#region Construction
		/// <summary>
		/// Initializes a new instance of the <see cref="TextWriterDecorator"/> class.
		/// </summary>
		/// <param name="writer">The writer.</param>
		/// <param name="filter">The filter.</param>
		public TextWriterDecorator(TextWriter writer, ChannelFilter filter) : base(filter) {
			if (writer == null) {
				throw new ArgumentNullException("writer");
			}

			m_writer = writer;
		}
		#endregion

		#region Operations
		/// <summary>
		/// Processes the specified value.
		/// </summary>
		/// <param name="value">The value.</param>
		/// <returns></returns>
		public override double Process(double value) {
			// The line written is the filtered value, not the raw input, and it uses the writer's
			// current culture formatting.
			value = base.Process(value);
			// Writes one line per sample synchronously, so a slow writer slows the acquisition
			// path.
			m_writer.WriteLine(value);
			return value;
		}
		#endregion

		#region Data
		readonly TextWriter m_writer;
		#endregion
	}
}
