using System.Threading.Tasks;

namespace Meltazo.Calibration
{
	/// <summary>
	/// Abstraction of static wait methods of desktop .NET Framework operation timing
	/// </summary>
	public interface IDelay
	{
		/// <summary>
		/// Delays the specified number of milliseconds.
		/// </summary>
		/// <param name="milliseconds">The milliseconds.</param>
		Task Delay(int milliseconds);
	}
}
