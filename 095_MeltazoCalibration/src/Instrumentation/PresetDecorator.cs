using System.Threading;
using Meltazo.IO.ChannelDecorators;
using Meltazo.IO.ChannelFilters;

namespace Meltazo.Calibration.Instrumentation
{
	/// <summary>
	/// It presets the data with a pre-defined amount and makes sense of the parameter.
	/// </summary>
	/// <remarks>
	/// To configure, sub-class, and in the Process() method, 
	/// <list type="bullet">
	///		<item><description>
	///			Measure a parameter, and pre-set the initial value.
	///		</description></item>
	///		<item><description>
	///			Determine the direction the parameter is travelling from,
	///			then toggle the direction sense.
	///		</description></item>
	///		<item><description>
	///			As you track the parameter in continued use you can adjust 
	///			the parameter in the Process method if required.
	///		</description></item>
	/// </list>
	/// </remarks>
	public class PresetDecorator : ChannelDecorator
	{
		/// <summary>
		/// Construct a preset decorator that presets and normalizes the data.
		/// </summary>
		/// <param name="filter">The next filter to decorate presets and normalizes the data.</param>
		public PresetDecorator(ChannelFilter filter) : base(filter)
		{
			m_directionSense = DirectionSense.Forward;
		}

		/// <summary>
		/// Preset and normalizes the data.
		/// </summary>
		/// <param name="value">The value to be preset and normalized.</param>
		/// <returns>The preset and normalized value.</returns>
		public override double Process(double value)
		{
			value = base.Process(value);
			// NaN passes through as is, with neither preset nor sign applied.
			if(!double.IsNaN(value))
			{
				// The preset is added before the sign flip, so Reverse gives -(x + p); e.g. x 2, p
				// 3 gives -5.
				value += this.Preset;
				if(DirectionSense == DirectionSense.Reverse)
				{
					value *= -1.0;
				}
			}
			return value;
		}

		/// <summary>
		/// Toggles sense of subsequent parameter from normal to reversed and vice versa.
		/// </summary>
		/// <remarks>
		/// The sense indicates direction. Forward means in same direction as before, (i.e. normal).
		/// Reverse means measurement of parameter is from the other direction.
		/// </remarks>
		public void ToggleDirectionSense()
		{
			// Only the sign is flipped; the stored preset stays, so ValueOf changes sign with it.
			DirectionSense = DirectionSense == DirectionSense.Forward ? DirectionSense.Reverse : DirectionSense.Forward;
		}

		/// <summary>
		/// The sense of the parameter as forward or reversed.
		/// </summary>
		/// <remarks>
		/// Indicates normal or reversed direction of data to be processed. To toggle from one to the 
		/// other use ToggleDirectionSense().
		/// </remarks>
		public DirectionSense DirectionSense
		{
			get
			{
				return m_directionSense;
			}
			set
			{
				m_directionSense = value;
			}
		}

		/// <summary>
		/// Returns the effective preset value accounting for the DirectionSense.
		/// </summary>
		/// <value>The preset value to be returned/set.</value>
		public double ValueOf
		{
			get
			{
				double preset = Preset;
				if(DirectionSense == DirectionSense.Reverse)
				{
					preset *= -1.0;
				}
				return preset;
			}
			set
			{
				// Stored negated in Reverse mode so that the getter, which negates again, returns
				// what was set.
				if(DirectionSense == DirectionSense.Reverse)
				{
					value *= -1.0;
				}
				this.Preset = value;
			}
		}

		/// <summary>
		/// The physical value that is being presented.
		/// </summary>
		/// <value>The actual value of the item being measured.</value>
		double Preset
		{
			get
			{
				// Interlocked keeps the double read and write whole when another thread changes
				// the preset mid-stream.
				return Interlocked.CompareExchange(ref m_preset, 0.0, 0.0);
			}
			set
			{
				Interlocked.Exchange(ref m_preset, value);
			}
		}

		double m_preset;

		DirectionSense m_directionSense;
	}
}
