/*
 * Checks that laser and sensor readings report validity correctly after a status change and
 * through a clone.
 */
using Meltazo.Calibration.Laser;
using Meltazo.Calibration.Sensors;
using Xunit;

namespace Calibration.Tests
{
  public class ReadingTests
  {
    [Fact]
    public void LaserReadingValidityFollowsItsStatus()
    {
      var reading = new LaserReading(1.5, LaserErrorStatus.None, 100);
      Assert.True(reading.Valid);
      // Validity follows the current status, not the status given at construction.
      reading.Status = LaserErrorStatus.NotAvailable;
      Assert.False(reading.Valid);
    }

    [Fact]
    public void SensorReadingCloneKeepsAnExplicitValidity()
    {
      var reading = new SensorReading<double>("Air", 20.0, true, 4, "C");
      Assert.True(reading.Clone().Valid);
      Assert.Equal(reading, reading.Clone());
    }
  }
}
