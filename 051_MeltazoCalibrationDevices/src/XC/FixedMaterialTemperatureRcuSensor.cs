/*
 * Represents a sensor with no hardware behind it. The reading is fixed at the constructor's value
 * with status Ok. The device info has serial "00000", version 0 and the construction time as its
 * calibration date.
 */
using System;

namespace Meltazo.Calibration.Devices.XC
{
    public class FixedMaterialTemperatureRcuSensor : RcuSensor
    {
        private readonly double m_defaultValue;

        public FixedMaterialTemperatureRcuSensor(string sensorName, double defaultValue, string unit)
            : base(sensorName, defaultValue, unit)
        {
            m_defaultValue = defaultValue;
            Reading = new Sensors.SensorReading(sensorName, defaultValue, Sensors.SensorStatus.Ok, unit);
            DeviceInfo = new SensorDeviceInfo()
            {
                // No hardware to back this fixed value
                CalibrationDate = DateTime.Now,
                SerialNumber = "00000",
                Version = 0
            };
        }

        /// <summary>
        /// Overriding Update skips the base decoding, so Reading and DeviceInfo never change after
        /// construction.
        /// </summary>
        public override void Update(RcuSensorUpdate response)
        {
            // do nothing, we have no hardware to back this up.
        }

        protected override double CalculateValue(RcuSensorUpdate response)
        {
            return m_defaultValue;
        }
    }
}
