/*
 * Holds the settings for a CAA measurement run: axis, direction, two velocities, step and level
 * counters and a real-error flag. It also blocks until a laser interferometer reports ready,
 * giving up after ten seconds.
 */
namespace Vallerix.Cmm.Support.Toolbox.CAAWizzard
{
using System.Diagnostics;
using System.Threading;

  public class CAAMeasureHelper
  {
    public bool IsDirectionPositive { get; set; }

    public CAAData.CMMAxis MovingAxis { get; set; }

    public double MoveVelocity { get; set; }

    public double AlignVelocity { get; set; }

    public int CurrentStepID { get; set; }

    public int CurrentHALevel { get; set; }

    public bool IsUseRealError { get; set; }

    public CAAMeasureHelper()
    {
      this.IsDirectionPositive = true;
      this.MovingAxis = CAAData.CMMAxis.XAxis;
      this.MoveVelocity = 25;
      this.AlignVelocity = 50;
      this.CurrentStepID = 0;
      this.CurrentHALevel = 1;
      this.IsUseRealError = false;
    }

    // ***************************************************************************************
    /// <summary>
    /// Waits for the Laser to become ready for the measurement (poll for warm up).
    /// </summary>
    /// <param name="laser">Instance of a LaserInterferometer class.</param>
    public bool WaitUntilLaserReady(LaserInterferometer laser, int poll_interval)
    {

      Stopwatch timeout = new Stopwatch();
      timeout.Start();
      // Readiness is checked before each sleep, so a laser that is already ready returns true at
      // once. With poll_interval 500 the loop makes about 20 polls, and the wait can run past
      // 10000 ms by up to one interval before it returns false.
      while (!laser.ReadyForMeasurement)
      {
        if (timeout.ElapsedMilliseconds > 10000)
        {
          timeout.Stop();
          return false;
        }
        Thread.Sleep(poll_interval);
      }

      return true;

    }
  }
}
