using Meltazo.IO.ChannelDecorators;
using Meltazo.IO.ChannelFilters;

namespace Meltazo.Calibration.Instrumentation
{
	/// <summary>
	/// The AC coupling filter.
	/// </summary>
	public class ACCoupledDecorator : ChannelDecorator
	{
		/// <summary>
		/// AC Coupling filter.
		/// </summary>
		/// <param name="slowResponseTime">Long term response time.</param>
		/// <param name="fastResponseTime">Short term response time.</param>
		/// <param name="inputFrequency">Measurement rate.</param>
		/// <param name="filter">The next filter in line.</param>
		public ACCoupledDecorator(double slowResponseTime, double fastResponseTime, double inputFrequency, ChannelFilter filter) : base((ChannelFilter)null)
		{
			// The averages are not chained to the next filter; only the preset stage forwards to
			// it, so the base decorator gets null.
			m_shortTermEwma = new EwmaDecorator(fastResponseTime, inputFrequency, null);
			m_longTermEwma = new EwmaDecorator(slowResponseTime, inputFrequency, null);
			m_preset = new PresetDecorator(filter);
		}

		/// <summary>
		/// Toggles sense of subsequent parameter from normal to reversed and back.
		/// </summary>
		/// <remarks>
		/// The sense indicates direction. Forward means in same direction as before, (i.e. normal). Reverse
		/// means measurement of parameter is from the other direction.
		/// </remarks>
		public void ToggleDirectionSense()
		{
			m_preset.ToggleDirectionSense();
		}

		/// <summary>
		/// Resets entire data chain.
		/// </summary>
		/// <remarks>
		/// Any intermediate data used by binder algorithm is reset and next value to pass through, will be processed
		/// from just this value onwards.
		/// </remarks>
		public override void ResetFilter()
		{
			// All three stages are reset together so the averages restart from the next value.
			m_shortTermEwma.ResetFilter();
			m_longTermEwma.ResetFilter();
			m_preset.ResetFilter();
		}

		/// <summary>
		/// Processes a new data element and returns a filtered data element.
		/// </summary>
		/// <param name="value">data element to be processed.</param>
		/// <returns>filtered data element.</returns>
		public override double Process(double value)
		{
			// Both averages see every sample so they stay in step; subtracting the slow one
			// removes the slowly varying offset, e.g. 10.3 minus 10.0 gives 0.3.
			double d = m_shortTermEwma.Process(value);
			double d2 = m_longTermEwma.Process(value);
			// While either average still returns NaN, the raw value passes on to the preset
			// unchanged.
			if(!double.IsNaN(d) && !double.IsNaN(d2))
			{
				value = d - d2;
			}
			return m_preset.Process(value);
		}

		/// <summary>
		/// Get or set response time of the slow stage of AC coupling
		/// </summary>
		/// <remarks>The response time of the AC coupling filter.</remarks>
		public double SlowResponseTime
		{
			get
			{
				return m_longTermEwma.ResponseTime;
			}
			set
			{
				m_longTermEwma.ResponseTime = value;
			}
		}

		/// <summary>
		/// Get or set response time of the fast stage of the AC coupling.
		/// </summary>
		/// <remarks>The response time of the AC coupling filter.</remarks>
		public double FastResponseTime
		{
			get
			{
				return m_shortTermEwma.ResponseTime;
			}
			set
			{
				m_shortTermEwma.ResponseTime = value;
			}
		}

		/// <summary>
		/// Gets/Set direction of subsequent measurement.
		/// </summary>
		public DirectionSense DirectionSense
		{
			get
			{
				return m_preset.DirectionSense;
			}
			set
			{
				m_preset.DirectionSense = value;
			}
		}

		EwmaDecorator m_shortTermEwma;

		EwmaDecorator m_longTermEwma;

		PresetDecorator m_preset;
	}
}
