using System;
using System.Diagnostics.CodeAnalysis;

namespace Meltazo.Calibration.Devices.XM
{
	/// <summary>
	/// Self Heating compensation.
	/// </summary>
	public class SelfHeatingCompensation : IEquatable<SelfHeatingCompensation>
	{
		/// <summary>
		/// X2 Self heating compensation.
		/// </summary>
		public double X2 { get; set; }

		/// <summary>
		/// Y2 Self heating compensation.
		/// </summary>
		public double Y2 { get; set; }

		/// <summary>
		/// Linear Self heating compensation.
		/// </summary>
		public double Linear { get; set; }

		/// <summary>
		/// Roll Self heating compensation.
		/// </summary>
		public double Roll { get; set; }

		/// <summary>
		/// Pitch Self heating compensation.
		/// </summary>
		public double Pitch { get; set; }

		/// <summary>
		/// Yaw Self heating compensation.
		/// </summary>
		public double Yaw { get; set; }

		/// <summary>
		/// Checks whether objects are equal by value.
		/// </summary>
		/// <param name="other">Second object.</param>
		/// <returns>The status of equality.</returns>
		[SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods", MessageId = "0")]
		public bool Equals(SelfHeatingCompensation other)
		{
			// A null argument throws and does not return false.
			Guard.ArgumentNotNull(other, "other");
			// All six terms are compared exactly, with no tolerance.
			return X2 == other.X2 &&
				   Y2 == other.Y2 &&
				   Linear == other.Linear &&
				   Roll == other.Roll &&
				   Pitch == other.Pitch &&
				   Yaw == other.Yaw;
		}
	}
}
