using System.ComponentModel;
using System.Runtime.InteropServices;

namespace Vallerix.Diagnostics.Performance
{
  /// <summary>
  /// Provides a high resolution stopwatch.
  /// </summary>
  public class Counter
  {
    private long start;
    private long stop;
    private long frequency;
    private bool running;

    [DllImport("KERNEL32")]
    private static extern bool QueryPerformanceCounter(out long lpPerformanceCount);

    [DllImport("Kernel32.dll")]
    private static extern bool QueryPerformanceFrequency(out long lpFrequency);

    /// <summary>
    /// Scales seconds to nanoseconds for Duration. It is held as a decimal but converted to double
    /// before use.
    /// </summary>
    private decimal multiplier = new decimal(1.0e9);

    /// <summary>
    /// Initializes a new instance of the Counter class.
    /// </summary>
    public Counter()
    {
      //zero frequency
      if (!QueryPerformanceFrequency(out frequency))
        throw new Win32Exception();
    }

    /// <summary>
    /// Starts the counter.
    /// </summary>
    public void Start()
    {
      running = true;
      QueryPerformanceCounter(out start);
    }

    /// <summary>
    /// Stops the counter.
    /// </summary>
    public void Stop()
    {
      running = false;
      QueryPerformanceCounter(out stop);
    }

    /// <summary>
    /// Gets the counter value at when the Start method has been called.
    /// </summary>
    public long StartCount
    {
      get { return start; }
    }

    /// <summary>
    /// Gets the counter value at when the Stop method has been called.
    /// </summary>
    public long StopCount
    {
      get { return stop; }
    }

    /// <summary>
    /// Gets the counters period of the performance counter in hertz (counts per second).
    /// </summary>
    public long Frequency
    {
      get { return frequency; }
    }

    /// <summary>
    /// Gets a values indicating whether the counter is running.
    /// </summary>
    public bool IsRunning
    {
      get { return running; }
    }

    /// <summary>
    /// Gets the duration for an iteration
    /// </summary>
    /// <param name="iterations">Number of iterations</param>
    /// <returns>The duration of an iteration in nanoseconds</returns>
    public double Duration(int iterations)
    {
      // Example: with Frequency 10,000,000, StopCount - StartCount of 25,000 and 5 iterations, the
      // result is 25,000 * 1e9 / 10,000,000 / 5 = 500,000 ns. The math is done in double, so zero
      // iterations gives Infinity or NaN rather than an exception.
      return (((stop - start) * (double)multiplier / frequency) / iterations);
    }
  }
}
