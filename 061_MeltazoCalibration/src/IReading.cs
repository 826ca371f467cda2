using System.Diagnostics.CodeAnalysis;

namespace Meltazo.Calibration
{
	/// <summary>
	/// Interface for a simple double measurement which can be invalid.
	/// </summary>
	public interface IReading : IReading<double>
	{
		/// <summary>
		/// Makes a copy of this reading
		/// </summary>
		/// <returns>The copy</returns>
		new IReading Clone();
	}
}
