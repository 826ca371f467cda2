using Meltazo.Calibration.Sensors;
using Meltazo.Calibration.Compensation;

namespace Meltazo.Calibration.XLLaserSystem.Compensation
{
  /// <summary>
  /// Represents a Meltazo XC RCU Material Temperature Sensor.
  /// </summary>
  public class RcuMaterialTemperatureSensor : RcuSensor
  {
    /// <summary>
    /// The minimum value that can be set as the sensor reading when the
    /// status is set to <see cref="SensorStatus.OK"/>.
    /// </summary>
    /// <remarks>
    /// If a reading of less than this value is reported
    /// by the sensor, it will be ignored unless the reported status is set
    /// to <see cref="SensorStatus.PortReadFail"/>.
    /// </remarks>
    public const double MinimumValidTemperature = -5;

    /// <summary>
    /// The maximum value that can be set as the sensor reading when the
    /// status is set to <see cref="SensorStatus.OK"/>.
    /// </summary>
    /// <remarks>
    /// If a reading of greater than this value is reported
    /// by the sensor, it will be ignored unless the reported status is set
    /// to <see cref="SensorStatus.PortReadFail"/>.
    /// </remarks>
    public const double MaximumValidTemperature = 55;

    /// <summary>
    /// Initializes a new instance of the
    /// <see cref="RcuMaterialTemperatureSensor"/> class with the specified
    /// instance identifier.
    /// </summary>
    /// <param name="id">A string that identifies the instance.</param>
    public RcuMaterialTemperatureSensor(string id) :
      base(id, EnvironmentalSensorKind.MaterialTemperatureSensor)
    {
      // Starts at 20 so consumers have a value before the first packet arrives. With raw 2560 and
      // offset 0 it matches what CalculateReading would give.
      this.LatestReading = new RcuSensorReading(20);
    }

    /// <summary>
    /// When overridden in a derived class, gets the product description.
    /// </summary>
    /// <value>The product description.</value>
    protected override string ProductDescription
    {
      get { return "Meltazo XC Material Temperature Sensor"; }
    }

    /// <summary>
    /// Calculates the instantaneous sensor value.
    /// </summary>
    /// <param name="reading">The raw value.</param>
    /// <param name="offset">The sensor offset.</param>
    /// <returns>The instantaneous sensor value.</returns>
    protected override double CalculateReading(int reading, int offset)
    {
      // The raw count plus the offset, in units of 1/128. For example, raw 2600 with offset -40
      // gives 2560 / 128 = 20.0. Adding in double means the int sum cannot overflow.
      return ((double)reading + offset) / 128.0;
    }

    /// <summary>
    /// When overridden in a derived class,
    /// creates a sensor reading with the given values.
    /// </summary>
    /// <param name="reading">The reading to add to the reading.</param>
    /// <param name="portStatus">The port status.</param>
    /// <param name="rcuStatus">The RCU sensor status.</param>
    /// <returns>The reading as a <see cref="RcuSensorReading"/>.</returns>
    protected override RcuSensorReading CreateReading(double reading,
      SensorStatus portStatus, RcuSensorStatus rcuStatus)
    {
      // Only an OK status is checked against the range. Any failure status the port reports is
      // passed on unchanged, whatever the reading.
      if (portStatus == SensorStatus.OK)
      {
        // The bounds are exclusive, so exactly -5 or 55 still counts as OK.
        if (reading < MinimumValidTemperature ||
          reading > MaximumValidTemperature)
        {
          // The out-of-range value is still stored, but its status marks it as unusable.
          portStatus = SensorStatus.ReadingInvalid;
        }
      }
      
      return base.CreateReading(reading, portStatus, rcuStatus);
    }
  }
}
