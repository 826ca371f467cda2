using System;
using System.Globalization;
using System.Text;

namespace Meltazo.Calibration.Compensation
{
	/// <summary>
	/// Material expansion reading taking value, coefficient and material temperature 
	/// </summary>
	[Serializable]
	public class MaterialExpansionReading : Reading
	{
		/// <summary>
		/// Both fields are fixed at construction, so the reading is immutable once made.
		/// </summary>
		private readonly double m_coefficient;
		private readonly Reading m_materialTemperature;

		/// <summary>
		/// Constructor
		/// </summary>
		/// <param name="value">Reading's value</param>
		/// <param name="coefficient">Coefficient</param>
		/// <param name="materialTemperature">Reading object containing temperature</param>
		public MaterialExpansionReading(double value, double coefficient, Reading materialTemperature)
			: base(value, materialTemperature != null ? materialTemperature.Valid : true)
		{
			m_coefficient = coefficient;
			m_materialTemperature = materialTemperature;
		}

		/// <summary>
		/// Gets expansion coefficient
		/// </summary>
		public double ExpansionCoefficient
		{
			get
			{
				return m_coefficient;
			}
		}

		/// <summary>
		/// Gets reading containing material temperature
		/// </summary>
		public Reading MaterialTemperature
		{
			get
			{
				return m_materialTemperature;
			}
		}

		/// <summary>
		/// Creates a new object that is a copy of this
		/// </summary>
		/// <returns>The clone</returns>
		public override IReading Clone()
		{
			// Shares the same temperature reading rather than cloning it.
			return new MaterialExpansionReading(ValueOf, m_coefficient, m_materialTemperature);
		}

		/// <summary>
		/// Checks material expansion readings for equality
		/// </summary>
		/// <param name="obj">Object to check against</param>
		/// <returns>True if equal</returns>
		public override bool Equals(object obj)
		{
			// Base Equals is relied on to reject null and other types before the cast below; the
			// cast throws if a derived base check lets in another type.
			if (!base.Equals(obj))
				return false;

			MaterialExpansionReading dMatExpReading = ((MaterialExpansionReading)obj);

			// Exact double comparison, so coefficients that differ only by rounding are unequal.
			return m_coefficient == dMatExpReading.m_coefficient &&
				object.Equals(m_materialTemperature, dMatExpReading.m_materialTemperature);
		}

		/// <summary>
		/// Generate hash code
		/// </summary>
		/// <returns>hash code</returns>
		public override int GetHashCode()
		{
			// XOR of the parts, consistent with Equals: equal readings share coefficient and
			// temperature, so they hash alike.
			return base.GetHashCode() ^ m_coefficient.GetHashCode() ^
				(m_materialTemperature == null ? 0 : m_materialTemperature.GetHashCode());
		}

		/// <summary>
		/// Converts into a string for debugging purpose
		/// </summary>
		/// <returns>Converted string</returns>
		public override string ToString()
		{
			StringBuilder sbDebugString = new StringBuilder();

			sbDebugString.Append(base.ToString());
			sbDebugString.Append(Environment.NewLine);
			sbDebugString.Append("MaterialTemperature: ");
			if (MaterialTemperature == null)
			{
				sbDebugString.Append("null");
			}
			else
			{
				sbDebugString.Append(MaterialTemperature.ToString());
			}
			sbDebugString.Append(Environment.NewLine);
			// Invariant culture keeps the decimal separator the same on every machine.
			sbDebugString.Append("ExpansionCoefficient: " + ExpansionCoefficient.ToString(CultureInfo.InvariantCulture));

			return sbDebugString.ToString();
		}
	}
}
