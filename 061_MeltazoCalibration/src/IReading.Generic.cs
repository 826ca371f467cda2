namespace Meltazo.Calibration
{
	/// <summary>
	/// Interface for a measurement of a given type which can be invalid.
	/// </summary>
	/// <typeparam name="T">Type of the measured value</typeparam>
	public interface IReading<T>
	{
		/// <summary>
		/// Gets the measured value
		/// </summary>
		T ValueOf { get; }

		/// <summary>
		/// Gets whether the measured value is valid
		/// </summary>
		bool Valid { get; }

		/// <summary>
		/// Makes a copy of this reading
		/// </summary>
		/// <returns>The copy</returns>
		IReading<T> Clone();
	}
}
