/*
 * Builds one chain of channel filters for laser readings: datum, boxcar averaging, then
 * multipliers for half the lambda, material expansion, a 1e-6 unit scale and the optical factor,
 * with the preset filter wrapped outermost. PreFilters exposes that chain, and the properties and
 * methods below only tune or reset filters inside it, so the chain itself never changes after
 * construction. AveragingPeriod and SampleRate together set the boxcar size, and either may be set
 * first.
 */
using Meltazo.IO.ChannelDecorators;
using Meltazo.IO.ChannelFilters;

namespace Meltazo.Calibration.Jalvifen.Models.XL
{
	public abstract class BaseLaserConfiguration
	{
		private readonly DatumFilter m_datum;
		private readonly PresetFilter m_presetFilter;
		private readonly Multiplier m_lambdaFilter;
		private readonly Multiplier m_materialExpansionFilter;
		private readonly Multiplier m_unitFilter;
		private readonly Multiplier m_opticalFactorFilter;
		private readonly ChannelFilter m_firstFilter;
		private readonly Boxcar2Filter m_averaging;
		private double m_averagingPeriod;
		private double m_sampleRate;

		protected BaseLaserConfiguration()
		{
			m_datum = new DatumFilter();
			m_presetFilter = new PresetFilter();
			m_lambdaFilter = new Multiplier(1.0);
			m_materialExpansionFilter = new Multiplier(1.0);
			m_unitFilter = new Multiplier(1e-6);
			m_averaging = new Boxcar2Filter(1);
            m_opticalFactorFilter = new Multiplier(1.0);

            //apply these filters before the display is updated
            ChannelFilter filters = new WrappedFilterDecorator(m_datum, m_averaging);
			filters = new WrappedFilterDecorator(filters, m_lambdaFilter);
			filters = new WrappedFilterDecorator(filters, m_materialExpansionFilter);
			filters = new WrappedFilterDecorator(filters, m_unitFilter);
            filters = new WrappedFilterDecorator(filters, m_opticalFactorFilter);
            //then apply the presets filter and display it
            m_firstFilter = new WrappedFilterDecorator(filters, m_presetFilter);

            MaterialExpansionFactor = 1.0;
		}

		/// <summary>
		/// Gets the filter to apply the first adjustment to the readings when they are
		/// verified
		/// </summary>
		public ChannelFilter PreFilters
		{
			get { return m_firstFilter; }
		}


		public double Lambda
		{
			// The multiplier holds half the wavelength, so setting 2.0 stores 1.0 and reading
			// gives 2.0 back.
			get { return m_lambdaFilter.Value * 2; }
			set { m_lambdaFilter.Value = value / 2; }
		}


		public double MaterialExpansionFactor
		{
			get { return m_materialExpansionFilter.Value; }
			set { m_materialExpansionFilter.Value = value; }
		}

        public double OpticalFactor
        {
            get { return m_opticalFactorFilter.Value; }
            set { m_opticalFactorFilter.Value = value; }
        }

		public void ApplyPreset( double preset )
		{
			m_presetFilter.ApplyPreset( preset );
		}

		public void AdjustPreset( double presetDelta )
		{
			m_presetFilter.AdjustPreset( presetDelta );
		}

		/// <summary>
		/// Clears the datum, averaging and preset state together; the sign chosen by ToggleSign is
		/// kept, since PresetFilter.ResetFilter leaves it.
		/// </summary>
		public void Datum()
		{
			m_datum.ResetFilter();
			m_averaging.ResetFilter();
			m_presetFilter.ResetFilter();
		}

		public double AveragingPeriod
		{
			get { return m_averagingPeriod; }
			set
			{
				m_averagingPeriod = value;
				if ( value == 0.0 )
				{
					m_averaging.Size = 1;
				}
				else
				{
					if ( SampleRate != 0.0 )
					{
						// Size is the product truncated to an int, e.g. 0.25 * 10 gives 2; while
						// SampleRate is still zero the size is left until SampleRate is set.
						m_averaging.Size = (int) ( value * SampleRate );
					}
				}
			}
		}

		public void ToggleSign()
		{
			m_presetFilter.ToggleSign();
		}

		public double SampleRate
		{
			get { return m_sampleRate; }
			set
			{
				m_sampleRate = value;
				if ( m_sampleRate != 0.0 )
				{
					if ( AveragingPeriod == 0.0 )
					{
						m_averaging.Size = 1;
					}
					else
					{
						m_averaging.Size = (int) ( AveragingPeriod * m_sampleRate );
					}
				}
				// The averaging history is reset on every rate change, even when the rate is zero
				// and the size is unchanged.
				m_averaging.ResetFilter();
			}
		}
	}
}
