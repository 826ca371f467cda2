/*
 * Holds an immutable measurement kind and uses its name as the text form.
 */
namespace Meltazo.Calibration.Instrumentation
{
	public class MeasurementParameters
	{
		/// <summary>
		/// Only subclasses can create instances.
		/// </summary>
		protected MeasurementParameters(MeasurementKind measurementKind)
		{
			m_measurementKind = measurementKind;
		}

		public override string ToString ()
		{
			return MeasurementKind.ToString();
		}

		public MeasurementKind MeasurementKind
		{
			get
			{
				return m_measurementKind;
			}
		}

		readonly MeasurementKind m_measurementKind;
	}
}
