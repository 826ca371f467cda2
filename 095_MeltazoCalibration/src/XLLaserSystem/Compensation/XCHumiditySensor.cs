using Meltazo.Calibration.Compensation;
using Meltazo.Calibration.Sensors;
using Meltazo.Calibration.XLLaserSystem.Properties;

namespace Meltazo.Calibration.XLLaserSystem.Compensation
{
    // The readings of this older generation carry a sensor status: 061's SensorReading.
    using Reading = Meltazo.Calibration.Sensors.SensorReading;
    /// <summary>
    /// Reports partial pressure of water vapour as its latest reading and also derives relative
    /// humidity against the separate air temperature sensor.
    /// </summary>
    public class XCHumiditySensor : EnvironmentalSensor
    {
        public XCHumiditySensor(string id, EnvironmentalSensor airTempSensor)
            : base(id, EnvironmentalSensorKind.AirHumiditySensor)
        {
            if (airTempSensor == null)
            {
                throw new System.ArgumentNullException("airTempSensor");
            }

            // Humidity is re-expressed at the measured air temperature, so only an air temperature
            // sensor is accepted.
            if (airTempSensor.Kind != EnvironmentalSensorKind.AirTemperatureSensor)
            {
                throw new System.ArgumentException(Resources.Argument_AirTempSensorRequired,
                    "airTempSensor");
            }

            // Defaults are 50 % humidity at 20 degrees, both not valid until the first update.
            m_relativeHumidity = new SensorReading(50.0, SensorStatus.NotCalibrated);
            double defaultPartialPressure =
                Edlen.GetPartialPressureOfWaterVapor(50.0, 
                20.0);
            m_partialPressure = new XCHumiditySensorReading(defaultPartialPressure);
            LatestReading = m_partialPressure;
            m_airTempSensor = airTempSensor;
            m_syncObject = new object();
        }

        public Reading PartialPressureOfWaterVapor
        {
            get
            {
                return m_partialPressure;
            }
        }

        public Reading RelativeHumidity
        {
            get
            {
                return m_relativeHumidity;
            }
        }

        public override void UpdateSensor(Command updateCommand)
        {
            XCSensorUpdateCommand xcUpdateCommand = updateCommand as XCSensorUpdateCommand;
            if (xcUpdateCommand == null)
            {
                throw new System.InvalidOperationException();
            }

            xcUpdateCommand.Execute();

            XCHumiditySensorUpdate update = xcUpdateCommand.SensorUpdate as XCHumiditySensorUpdate;
            if (update == null)
            {
                throw new System.InvalidOperationException();
            }
            
            // The reading pair is swapped under a lock so a concurrent MakeSensorUnavailable
            // cannot mix old and new values.
            lock (m_syncObject)
            {
                int SOrh = 0;
                int SOt = 0;
                XCHumiditySensorStatus humidityStatus = XCHumiditySensorStatus.None;

                // When the port reports a status, these previous values are kept and only the
                // status changes.
                double humidity = m_relativeHumidity.ValueOf;
                double partialPressureOfWaterVapor = m_partialPressure.ValueOf;

                SensorStatus portStatus = update.PortStatus;
                SensorStatus status = portStatus;
                if (portStatus == SensorStatus.None)
                {
                    SOrh = update.HumidityReading;
                    SOt = update.TemperatureReading;
                    humidityStatus = update.SensorStatus;

                    /* Calculate air temperature from information from this sensor */
                    double airTemperature = CalculateAirTemperature(SOt);
                   
                    /* Calculate humidity from SOrh and the air temperature */
                    double sensorHumidity = CalculateHumidity(SOrh, airTemperature);

                    /* Use the calculated humidity and air temperature to calculate
                       the partial pressure of water vapour */
                    partialPressureOfWaterVapor = Edlen.GetPartialPressureOfWaterVapor(sensorHumidity, airTemperature);

                    /* Get the latest directly measured air temperature value to use 
                       in the final humidity dataset */
                    Reading airTemperatureReading = m_airTempSensor.LatestReading;
                    // Without a valid air temperature the previous humidity is kept and the
                    // reading takes the air temperature sensor's status.
                    if (airTemperatureReading.Valid)
                    {
                        humidity = Edlen.GetHumidity(partialPressureOfWaterVapor, airTemperatureReading.ValueOf);
                        // The result is clamped to 0 to 100 percent, because recalculating at
                        // another temperature can overshoot.
                        if (humidity > 100.0)
                        {
                            humidity = 100.0;
                        }
                        if (humidity < 0.0)
                        {
                            humidity = 0.0;
                        }
                    }
                    else
                    {
                        status = airTemperatureReading.SensorStatus;
                    }
                }
                
                m_relativeHumidity = new SensorReading(humidity, status);
                m_partialPressure = new XCHumiditySensorReading(
                    partialPressureOfWaterVapor, portStatus,
                    SOrh, SOt, humidityStatus, m_relativeHumidity);
                base.LatestReading = m_partialPressure;
            }           
        }

        public override void MakeSensorUnavailable()
        {
            lock (m_syncObject)
            {
                // The old values are kept but rebuilt without a valid status.
                m_partialPressure = new XCHumiditySensorReading(PartialPressureOfWaterVapor.ValueOf);
                m_relativeHumidity = new SensorReading(RelativeHumidity.ValueOf, SensorStatus.NotCalibrated);
                LatestReading = m_partialPressure;
            }
        }

        /// <summary>
        /// Calculates the air temperature from the sensor temperature.
        /// </summary>
        /// <param name="SOt">The amplitude reading from the temperature sensor.</param>
        /// <returns>The air temperature.</returns>
        /// <remarks>This method uses equation 2 from the XC-4 Weather Station Guide and is required
        /// to calculate the absolute humidity.</remarks>
        private static double CalculateAirTemperature(double SOt)
        {
            // Linear conversion: a count of 6000 gives -39.66 + 60 = 20.34 degrees.
            double airTemperature = -39.66 + 0.01 * SOt;
            return airTemperature;
        }

        /// <summary>
        /// Calculates the actual humidity from the humidity based on sensor amplitude reading for a particular
        /// air temperature.
        /// </summary>
        /// <param name="SOrh">The amplitude reading from the humidity sensor.</param>
        /// <param name="airTemperature">The air temperature, typically calculated from SOt.</param>
        /// <returns>The actual humidity.</returns>
        /// <remarks>This method uses equation 3 from the XC-4 Weather Station Guide and is required
        /// to calculate the partial pressure of water vapour.</remarks>
        private static double CalculateHumidity(double SOrh, double airTemperature)
        {
            // Quadratic in the count, then corrected for temperature away from 25 degrees. For
            // example, a count of 1500 at 25 degrees gives about 49.4 percent.
            double uCalc = -2.0468 + SOrh * (0.0367 + SOrh * -0.0000015955);
            double humidity = (airTemperature - 25) * (0.01 + 0.00008 * SOrh) + uCalc;
            return humidity;
        }

        private XCHumiditySensorReading m_partialPressure;
        private SensorReading m_relativeHumidity;
        private EnvironmentalSensor m_airTempSensor;
        private object m_syncObject;
    }
}
