using Meltazo.Calibration.Compensation;
using Meltazo.Calibration.Sensors;

namespace Meltazo.Calibration.XLLaserSystem.Compensation
{
    public class RcuAirPressureSensor : RcuSensor
    {
        public RcuAirPressureSensor(string id)
            : base(id, EnvironmentalSensorKind.AirPressureSensor)
        {
            // Standard atmospheric pressure
            LatestReading = new RcuSensorReading(101325.0);
        }

        protected override string ProductDescription
        { get { return "Meltazo XC Air Pressure Sensor"; } }

        /// <summary>
        /// XC sensors have a particular reporting method - the top three bits represent
        /// a scale for the current reading. You must shift the reading accordingly.
        /// </summary>
        /// <param name="reading">Sensor reading</param>
        /// <param name="offset">Sensor offset</param>
        /// <returns>Sensor reading in pascals</returns>
        protected override double CalculateReading(int reading, int offset)
        {
            const double RangeFactor = 2.5;

            // The top three bits are a scale that moves below the 13 value bits. For example,
            // 0x2001 gives scale 1 and value 1, so (1 << 3) + 1 = 9, and with offset 0 the result
            // is 9 × 2.5 = 22.5 Pa.
            int scaleBits = (reading & 0xE000) >> 13;
            int scale = scaleBits & 0x7;

            // Move the three scale bits to the bottom of the reading
            reading = ((reading & 0x1FFF) << 3) + scale;

            return ((double)reading + offset) * RangeFactor;
        }

        protected override RcuSensorReading CreateReading(double reading, SensorStatus portStatus, RcuSensorStatus rcuStatus)
        {
            // An out-of-range sensor is treated as a hardware error.
            if (portStatus == SensorStatus.Nominal && rcuStatus == RcuSensorStatus.OutOfRange)
            {
                portStatus = SensorStatus.SensorHardwareError;
            } 
            return base.CreateReading(reading, portStatus, rcuStatus);
        }
    }
}
