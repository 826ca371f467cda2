/*
 * Shifts readings so the last value seen when ApplyPreset runs reads as the preset: output = sign
 * * (value - datum) + preset.
 */
using Meltazo.IO.ChannelFilters;

namespace Meltazo.Calibration.Jalvifen.Models.XL
{
	public class PresetFilter : ChannelFilter
	{
		private double m_presetValue;
		private double m_presetDatum;
		private double m_lastValue;
		private int m_sign = 1;

		public override void ResetFilter()
		{
			base.ResetFilter();
			m_presetValue = 0.0;
			m_presetDatum = 0.0;
		}

		public override double Process( double value )
		{
			m_lastValue = value;
			return m_sign * ( value - m_presetDatum ) + m_presetValue;
		}

		public void ApplyPreset( double preset )
		{
			m_presetValue = preset;
			// E.g. last value 5, preset 2: input 7 gives 4, or 0 after ToggleSign.
			m_presetDatum = m_lastValue;
		}

		public void AdjustPreset( double presetDelta )
		{
			m_presetValue += presetDelta;
		}

		public void ToggleSign()
		{
			m_sign *= -1;
		}
	}
}
