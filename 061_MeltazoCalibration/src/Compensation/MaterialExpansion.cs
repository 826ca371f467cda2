using System;

namespace Meltazo.Calibration.Compensation
{
	/// <summary>
	/// Class for material expansion calculations and holds static temperature values
	/// </summary>
	public sealed class MaterialExpansion
	{
		/// <summary>
		/// Standard temperature degrees centigrade
		/// </summary>
		public const double StandardMaterialTemperature = 20.0;

		/// <summary>
		/// Coefficient is in parts per million per °C, which is why UpdateFactor scales by 1e-6.
		/// </summary>
		private double m_coefficient;
		private Reading m_materialTemperature;
		private MaterialExpansionReading m_value;

		/// <summary>
		/// Default constructor
		/// </summary>
		public MaterialExpansion() : this(0.0, StandardMaterialTemperature)
		{
		}

		/// <summary>
		/// Constructor takes coefficient of expansion and temperature
		/// </summary>
		/// <param name="coefficient">Value</param>
		/// <param name="materialTemperature">Temperature</param>
		public MaterialExpansion(double coefficient, double materialTemperature)
			: this(coefficient, new Reading(materialTemperature, true))
		{
		}

		/// <summary>
		/// Constructor taking coefficient of expansion and a valid material temperature
		/// </summary>
		/// <param name="coefficient">Value</param>
		/// <param name="materialTemperature">Temperature</param>
		public MaterialExpansion(double coefficient, Reading materialTemperature)
		{
			if (materialTemperature == null)
				throw new ArgumentNullException(nameof(materialTemperature));

			m_coefficient = coefficient;
			m_materialTemperature = materialTemperature;

			UpdateFactor();
		}

		/// <summary>
		/// Gets the coefficient of the material
		/// </summary>
		public double Coefficient
		{
			get
			{
				return m_coefficient;
			}
			set
			{
				// Every setter rebuilds Reading, so the reading handed out earlier is never
				// changed in place.
				m_coefficient = value;
				UpdateFactor();
			}
		}

		/// <summary>
		/// Gets and sets current material temperature value
		/// </summary>
		public Reading MaterialTemperature
		{
			get
			{
				return m_materialTemperature;
			}
			set
			{
				if (value == null)
					throw new ArgumentNullException(nameof(value));

				m_materialTemperature = value;

				UpdateFactor();
			}
		}

		/// <summary>
		/// Gets the material expansion reading
		/// </summary>
		public MaterialExpansionReading Reading
		{
			get
			{
				return m_value;
			}
			private set
			{
				m_value = value;
			}
		}

		private void UpdateFactor()
		{
			double dCoefficient = Coefficient;
			var dMaterialTemperature = MaterialTemperature;
			// Relative growth from 20 °C; for example 11.5 ppm/°C at 22 °C gives 2 × 11.5 × 1e-6 =
			// 2.3e-5.
			double dTrueDeviation = ((dMaterialTemperature.ValueOf - StandardMaterialTemperature) * dCoefficient) * 1.0e-6;

			// Validity follows the temperature reading, so an invalid temperature makes the
			// expansion reading invalid.
			Reading = new MaterialExpansionReading(dTrueDeviation, dCoefficient, dMaterialTemperature);
		}
	}
}
