using System.Threading;

namespace Meltazo.Calibration
{
	/// <summary>
	/// Implements a basic time
	/// </summary>
	/// <remarks>This interface is identical to System.Threading.Timer <see href="http://msdn.microsoft.com/en-gb/library/system.threading.timer(v=vs.110).aspx"/></remarks>
	public interface ITimer
	{
		/// <summary>
		/// Attaches callback
		/// </summary>
		/// <param name="callback">The callback.</param>
		void Start(TimerCallback callback);

		/// <summary>
		/// Starts the timer.
		/// </summary>
		/// <param name="callback">A TimerCallback delegate representing a method to be executed.</param>
		/// <param name="state">An object containing information to be used by the callback method, or null.</param>
		/// <param name="dueTime">The amount of time to delay before callback is invoked, in milliseconds. Specify <see cref="Timeout.Infinite"/> to prevent the timer from starting. Specify zero (0) to start the timer immediately.</param>
		/// <param name="period">The time interval between invocations of callback, in milliseconds. Specify <see cref="Timeout.Infinite"/> to disable periodic signaling.</param>
		void Start(TimerCallback callback, object state, int dueTime, int period);

		/// <summary>
		/// Changes the start time and the interval between method invocations for a timer, using 
		/// 32-bit signed integers to measure time intervals.
		/// </summary>
		/// <param name="dueTime">The amount of time to delay before the invoking the callback method specified when the Timer was constructed, in milliseconds. Specify zero (0) to restart the timer immediately. </param>
		/// <param name="period">The time interval between invocations of the callback method specified when the Timer was constructed, in milliseconds. Specify <see cref="Timeout.Infinite"/> to disable periodic signaling.</param>
		/// <returns>True if the timer was successfully updated; otherwise, false.</returns>
		bool Change(int dueTime, int period);

		/// <summary>
		/// Stops timer
		/// </summary>
		void Stop();
	}
}
