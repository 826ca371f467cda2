using Meltazo.IO.ChannelFilters;
using System;
using System.Diagnostics;
using System.Text;


namespace Meltazo.IO.ChannelDecorators {
	/// <summary>
	/// Traces each value before and after the wrapped filter to a TraceSource, tagged with an event
	/// id.
	/// </summary>
	public class TraceDecorator : ChannelDecorator {
		#region Construction
		/// <summary>
		/// Initializes a new instance of the <see cref="TraceDecorator"/> class.
		/// </summary>
		/// <param name="filter">The filter.</param>
		public TraceDecorator(ChannelFilter filter) : this(0, filter) {
		}

		/// <summary>
		/// Initializes a new instance of the <see cref="TraceDecorator"/> class.
		/// </summary>
		/// <param name="id">The id.</param>
		/// <param name="filter">The filter.</param>
		public TraceDecorator(int id, ChannelFilter filter) : this(s_source, 0, filter) {
			// This chain passes id 0 to the three-argument constructor and then sets the real id
			// here.
			m_id = id;
			// Only one record is kept per decorator and it is overwritten on every call, so
			// concurrent Process calls would share it.
			m_record = new ProcessRecord();
		}

		/// <summary>
		/// Initializes a new instance of the <see cref="TraceDecorator"/> class.
		/// </summary>
		/// <param name="source">The source.</param>
		/// <param name="id">The id.</param>
		/// <param name="filter">The filter.</param>
		/// <exception cref="System.ArgumentNullException">source</exception>
		public TraceDecorator(TraceSource source, int id, ChannelFilter filter) : base(filter) {
			if (source == null) {
				throw new ArgumentNullException("source");
			}

			m_source = source;
			m_id = id;
			m_record = new ProcessRecord();
		}
		#endregion

		#region Operations
		/// <summary>
		/// Flushes this instance.
		/// </summary>
		public void Flush() {
			m_source.Flush();
		}

		/// <summary>
		/// Processes the specified value.
		/// </summary>
		/// <param name="value">The value.</param>
		/// <returns></returns>
		public override double Process(double value) {
			// Before holds the raw input and After holds the wrapped filter's output.
			m_record.Before = value;
			value = base.Process(value);
			m_record.After = value;
			// Listeners get the record object, and its text is built only when ToString is called.
			m_source.TraceData(TraceEventType.Information, m_id, m_record);
			return value;
		}

		/// <summary>
		/// Resets this instance.
		/// </summary>
		public override void ResetFilter() {
			// The reset is logged before it reaches the wrapped filter.
			m_source.TraceInformation("TraceDecorator::ResetFilter()");
			base.ResetFilter();
		}
		#endregion

		#region Embedded Types
		class ProcessRecord {
			public double Before {
				get { return m_before; }
				set { m_before = value; }
			}

			public double After {
				get { return m_after; }
				set { m_after = value; }
			}

			/// <summary>
			/// The builder is reused to avoid allocating on every call, which makes ToString unsafe
			/// to call from more than one thread at a time.
			/// </summary>
			public override string ToString() {
				m_text.Remove(0, m_text.Length);
				m_text.AppendFormat("{0} {1}", m_before, m_after);
				return m_text.ToString();
			}

			double m_before;
			double m_after;
			StringBuilder m_text = new StringBuilder(50);
		}
		#endregion

		#region Data

		/// <summary>
		/// This default source is shared by every instance that is not given its own source.
		/// </summary>
		static TraceSource s_source = new TraceSource("TraceDecorator");

		int m_id;
		ProcessRecord m_record;
		TraceSource m_source;
		#endregion
	}
}
