/*
 * Base filter for a named channel of an instrument. It passes values unchanged and keeps a copy of
 * the instrument's measurement parameters.
 */
using System;
using Meltazo.IO.ChannelFilters;

namespace Meltazo.Calibration.Instrumentation
{
	public abstract class Channel : ChannelFilter
	{
		protected Channel(string name, Instrument instrument)
		{
			// A null instrument is rejected. A null name is accepted.
			if(instrument == null)
			{
				throw new ArgumentNullException("instrument");
			}

			m_name = name;
			m_instrument = instrument;
			m_measurementParameters = instrument.MeasurementParameters;
		}

		public override double Process(double value)
		{
			// Refreshing on every sample keeps the cached parameters in step with the instrument
			// as data flows.
			m_measurementParameters = Instrument.MeasurementParameters;
			return value;
		}

		public override void ResetFilter()
		{ }

		public MeasurementParameters MeasurementParameters
		{
			get
			{
				return m_measurementParameters;
			}
		}

		public Instrument Instrument
		{
			get
			{
				return m_instrument;
			}
		}

		public string Name
		{
			get
			{
				return m_name;
			}
		}

		public double Resolution
		{
			get
			{
				return m_resolution;
			}
			// Only subclasses set resolution and range. Otherwise they stay at 0.
			protected set
			{
				m_resolution = value;
			}
		}

		public double MinValue
		{
			get
			{
				return m_minValue;
			}
			protected set
			{
				m_minValue = value;
			}
		}

		public double MaxValue
		{
			get
			{
				return m_maxValue;
			}
			protected set
			{
				m_maxValue = value;
			}
		}

		readonly string m_name;

		double m_resolution;

		double m_minValue;

		double m_maxValue;

		Instrument m_instrument;

		MeasurementParameters m_measurementParameters;
	}
}
