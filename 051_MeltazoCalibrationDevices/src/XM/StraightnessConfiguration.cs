using System;
using System.Diagnostics.CodeAnalysis;

namespace Meltazo.Calibration.Devices.XM
{
	/// <summary>
	/// Straightness configuration.
	/// </summary>
	public class StraightnessConfiguration : IEquatable<StraightnessConfiguration>
	{
		/// <summary>
		/// X-axis scale
		/// </summary>
		public double XScale { get; set; }

		/// <summary>
		/// Y-axis scale
		/// </summary>
		public double YScale { get; set; }

		/// <summary>
		/// Orthogonality
		/// </summary>
		public double Orthogonality { get; set; }

		/// <summary>
		/// Theta
		/// </summary>
		public double Theta { get; set; }

		/// <summary>
		/// Checks whether objects are equal by value.
		/// </summary>
		/// <param name="other">Second object.</param>
		/// <returns>The status of equality.</returns>
		[SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods", MessageId = "0")]
		public bool Equals(StraightnessConfiguration other)
		{
			// A null argument throws, unlike the usual Equals contract, which returns false for
			// null.
			Guard.ArgumentNotNull(other, "other");
			// Uses exact floating-point comparison, so values that differ only by rounding compare
			// unequal.
			return XScale == other.XScale &&
				   YScale == other.YScale &&
				   Orthogonality == other.Orthogonality &&
				   Theta == other.Theta;
		}
	}
}
