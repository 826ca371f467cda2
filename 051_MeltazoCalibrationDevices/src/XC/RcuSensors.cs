/*
 * Turns decoded RcuSensorUpdate packets into SensorReading values. RcuSensor.Update keeps the last
 * value unless the port reports Ok. On Ok it refreshes DeviceInfo from the packet's serial,
 * firmware and calibration fields and asks the subclass's CalculateValue for the new value. An
 * out-of-range flag then overrides the status. The temperature and pressure subclasses differ only
 * in how they scale the raw reading. The static Sensirion helpers convert raw air temperature and
 * humidity counts.
 */
using System;
using System.Diagnostics.CodeAnalysis;
using System.Globalization;
using System.Text;

namespace Meltazo.Calibration.Devices.XC
{
    using Meltazo.Calibration.Sensors;

    /// <summary>
    /// Event payload wrapping one SensorReading; SensorName is read from the reading rather than
    /// stored separately.
    /// </summary>
    public class SensorUpdatedEventArgs : EventArgs
    {
        #region Properties

        /// <summary>
        /// Gets the name of the sensor.
        /// </summary>
        /// <value>The name of the sensor.</value>
        public string SensorName => Reading.SensorName;

        public SensorReading Reading { get; private set; }

        #endregion

        #region Constructors

        public SensorUpdatedEventArgs(SensorReading reading)
        {
            // A null reading is rejected here, so SensorName can always dereference Reading.
            Guard.ArgumentNotNull(reading, nameof(reading));
            Reading = reading;
        }

        # endregion
    }

    public abstract class RcuSensor
    {
        private readonly string m_unit;

        protected RcuSensor(string sensorName, double defaultValue, string unit)
        {
            // An empty name is rejected as well as null, and both cases throw
            // ArgumentNullException.
            if (String.IsNullOrEmpty(sensorName))
            {
                throw new ArgumentNullException(nameof(sensorName));
            }

            Guard.ArgumentNotNull(unit, nameof(unit));

            m_unit = unit;
            SensorName = sensorName;

            // Until the first Update the reading carries the default value with status Setup.
            Reading = new SensorReading(sensorName, defaultValue, SensorStatus.Setup, unit);
        }

        #region Properties

        public string SensorName { get; private set; }

        public SensorReading Reading { get; protected set; }

        public SensorDeviceInfo DeviceInfo { get; protected set; }

        #endregion
        
        #region Methods

        public virtual void Update(RcuSensorUpdate response)
        {
            if (response == null)
            {
                throw new ArgumentNullException(nameof(response));
            }

            // The previous value is the fallback, so a port that is not Ok reports its last good
            // value with the port's status.
            double value = Reading.ValueOf;
            // The port status is converted by numeric value, so the two enums must keep matching
            // numbers.
            SensorStatus status = (SensorStatus) response.PortStatus;
            if (status == SensorStatus.Ok)
            {
                DeviceInfo = new SensorDeviceInfo
                {
                    CalibrationDate = DecodeCalibrationDate(response.SensorCalibrationDate),
                    Version = response.SensorFirmwareVersion,
                    SerialNumber = DecodeSerialNumber(response.SensorNetworkAddress)
                };

                // CalculateValue and the DeviceInfo refresh run only for an Ok port, so a failing
                // port leaves both untouched.
                value = CalculateValue(response);
            }

            // The out-of-range bit wins over any port status, even a non-Ok one whose value was
            // not recalculated.
            if (response.IsSensorOutOfRange)
            {
                status = SensorStatus.OutOfRange;
            }

            Reading = new SensorReading(SensorName, value, status, m_unit);
        }

        protected abstract double CalculateValue(RcuSensorUpdate response);

        /// <summary>
        /// The low 17 bits give the number, padded to at least five digits. Bits 17 to 21 plus 0x40
        /// give one ASCII letter. Bits 22 and 23 choose where that letter is inserted. Example: (2
        /// &lt;&lt; 22) | (1 &lt;&lt; 17) | 123 gives "00123", then 'A', inserted at position 0 to
        /// make "A00123".
        /// </summary>
        private static string DecodeSerialNumber(Int32 serialNumberBits)
        {
            Int32 numeric = serialNumberBits & 131071;
            string ser = numeric.ToString("00000", CultureInfo.InvariantCulture);
            ASCIIEncoding asciiEncoding = new ASCIIEncoding();
            byte[] alpha = new byte[1];
            alpha[0] = (byte)(((serialNumberBits >> 17) & 31) + 0x40);
            string strAlpha = asciiEncoding.GetString(alpha);
            switch ((serialNumberBits >> 22) & 3)
            {
                case 2:
                    ser = ser.Insert(0, strAlpha);
                    break;

                case 0:
                    ser = ser.Insert(1, strAlpha);
                    break;

                case 1:
                    ser = ser.Insert(2, strAlpha);
                    break;

                case 3:
                    ser = ser.Insert(3, strAlpha);
                    break;
                default:
                    return "NOTSET";
            }

            return ser;
        }

        /// <summary>
        /// Zero means no date was stored and yields the current time. Otherwise the year is in the
        /// high 16 bits, the month in bits 8 to 15 and the day in the low byte. A month or day out
        /// of range makes the DateTime constructor throw ArgumentOutOfRangeException.
        /// </summary>
        protected static DateTime DecodeCalibrationDate(Int32 calibrationBits)
        {
            if (calibrationBits == 0)
            {
                return DateTime.Now;
            }

            uint cb = (uint)calibrationBits;
            return new DateTime(
                year: (int)((cb >> 16) & 65535),
                month: (int)((cb >> 8) & 255),
                day: (int)(cb & 255));
        }

        #endregion
    }

    public class RcuTemperatureSensor : RcuSensor
    {
        public const double StandardMaterialTemperature = 20d;

        public RcuTemperatureSensor(string sensorName, double defaultValue, string unit)
            : base(sensorName, defaultValue, unit)
        {
        }

        #region Methods

        /// <summary>
        /// Example: a reading of 2560 with offset 0 gives 2560 × 0.0078125 = 20.0 degrees.
        /// </summary>
        protected override double CalculateValue(RcuSensorUpdate response)
        {
            if (response == null)
            {
                throw new ArgumentNullException(nameof(response));
            }

            double offset = response.SensorOffset;
            int reading = response.SensorReading;

            //  Value is a 2's compliment number and the sensor returns in units of 7.8125mK we
            //  need to convert it to units of degrees for external use.
            return (reading + offset) * 0.0078125;
        }

        #endregion
    }

    public class RcuPressureSensor : RcuSensor
    {
        public RcuPressureSensor(string sensorName, double defaultValue, string unit)
            : base(sensorName, defaultValue, unit)
        {
        }

        #region Methods

        protected override double CalculateValue(RcuSensorUpdate response)
        {
            if (response == null)
            {
                throw new ArgumentNullException(nameof(response));
            }

            double offset = response.SensorOffset;
            int reading = response.SensorReading;

            // Value is 16 bits as a 2's compliment number and is scaled by a factor of 2.5
            var pow = (reading & 0xE000) >> 13 & 7;
            return (((reading & 8191) << 3) + pow + offset) * 2.5;
        }

        #endregion
    }

    /// <summary>
    /// Static Helper to 'decompress' the data returned from the XC80 box for Temperature and Humidity and provide 
    /// conversion into degree celsius
    /// </summary>
    public static class SensirionHumiditySensor
    {
        /// <summary>
        /// Calculate the air temperature from the xc box data.
        /// </summary>
        /// <param name="SOt">The raw temperature reading.</param>
        [SuppressMessage("Microsoft.Naming", "CA1704:IdentifiersShouldBeSpelledCorrectly", MessageId = "Ot")]
        [SuppressMessage("Microsoft.Naming", "CA1704:IdentifiersShouldBeSpelledCorrectly", MessageId = "S")]
        [SuppressMessage("Microsoft.Naming", "CA1709:IdentifiersShouldBeCasedCorrectly", MessageId = "Ot")]
        [SuppressMessage("Microsoft.Naming", "CA1709:IdentifiersShouldBeCasedCorrectly", MessageId = "S")]
        [SuppressMessage("Microsoft.Naming", "CA1702:CompoundWordsShouldBeCasedCorrectly", MessageId = "SOt")]
        public static double CalculateAirTemperature(double SOt)
        {
            // Linear conversion. Example: a raw value of 6000 gives −39.66 + 60 = 20.34 degrees.
            return -39.66 + 0.01 * SOt;
        }

        /// <summary>
        /// Calculate the humidity.
        /// </summary>
        /// <param name="SOrh">The raw humidity reading.</param>
        /// <param name="airTemperature">The air temperature.</param>
        [SuppressMessage("Microsoft.Naming", "CA1704:IdentifiersShouldBeSpelledCorrectly", MessageId = "Orh")]
        [SuppressMessage("Microsoft.Naming", "CA1704:IdentifiersShouldBeSpelledCorrectly", MessageId = "S")]
        [SuppressMessage("Microsoft.Naming", "CA1709:IdentifiersShouldBeCasedCorrectly", MessageId = "S")]
        public static double CalculateHumidity(double SOrh, double airTemperature)
        {
            // A quadratic in the raw count, then a correction scaled by the distance from 25
            // degrees. Example: SOrh 1000 gives −2.0468 + 1000 × 0.0351045 = 33.0577. At 25
            // degrees the correction term is zero, so the result stays 33.0577.
            double ulinear = -2.0468 + SOrh * (0.0367 + (-0.0000015955) * SOrh);
            return (airTemperature - 25) * (0.01 + 0.00008 * SOrh) + ulinear;
        }
    }
}
