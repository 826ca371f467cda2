using System;
using System.Globalization;
using System.Text;

using Meltazo.Calibration.Instrumentation;
using Meltazo.Calibration.Sensors;

namespace Meltazo.Calibration.XLLaserSystem.Compensation
{
    /// <summary>
    /// Humidity sensor system status values.
    /// </summary>
    [Flags]
    public enum XCHumiditySensorStatus
    {
        /// <summary>
        /// No status flag.
        /// </summary>
        None = 0,
        /// <summary>
        /// The humidity sensor indicates eight bit resolution.
        /// </summary>
        EightBitResolution = 1,
        /// <summary>
        /// The humidity sensor program reload is disabled.
        /// </summary>
        NoProgramReload = (2),
        /// <summary>
        /// The humidity sensor heater is on.
        /// </summary>
        HeaterOn = (4),
        /// <summary>
        /// Battery is low.
        /// </summary>
        BatteryLow = (64)
    }

    /// <summary>
    /// A <see cref="SensorReading"/> for XC capsule humidity sensor.
    /// </summary>
    [Serializable]
    public class XCHumiditySensorReading : SensorReading
    {
        /// <summary>
        /// The raw humidity and temperature are kept as received, before any conversion, beside the
        /// converted readings.
        /// </summary>
        private int m_rawHumidity;
        private int m_rawTemperature;
        /// <summary>
        /// This holds a flags value, so several states such as HeaterOn and BatteryLow can be set
        /// together.
        /// </summary>
        private XCHumiditySensorStatus m_humidityStatus;
        private SensorReading m_humidity;

        /// <summary>
        /// Initializes a new instance of the <see cref="XCHumiditySensorReading"/> class.
        /// </summary>
        public XCHumiditySensorReading()
            : this(0.0)
        {
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="XCHumiditySensorReading"/> class.
        /// </summary>
        public XCHumiditySensorReading(double valueOf)
            : this(valueOf, SensorStatus.NotCalibrated, 0, 0, XCHumiditySensorStatus.None, null)
        {
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="XCHumiditySensorReading"/> class.
        /// </summary>
        public XCHumiditySensorReading(double valueOf, SensorStatus xcStatus, int rawHumidity, int rawTemperature, XCHumiditySensorStatus humidityStatus, SensorReading humidity)
            : base(valueOf, xcStatus)
        {
            // The raw values and status are stored as given, with no range check; the
            // parameterless and single-value constructors store zero and None.
            m_rawHumidity = rawHumidity;
            m_rawTemperature = rawTemperature;
            m_humidityStatus = humidityStatus;
            // This may be null, so callers of Humidity must check before using it.
            m_humidity = humidity;
        }

        /// <summary>
        /// Gets the humidity reading.
        /// </summary>
        public SensorReading Humidity
        {
            get
            {
                return m_humidity;
            }
        }

        /// <summary>
        /// Gets the raw humidity value.
        /// </summary>
        public int RawHumidity
        {
            get
            {
                return m_rawHumidity;
            }
        }

        /// <summary>
        /// Gets the raw temperature value.
        /// </summary>
        public int RawTemperature
        {
            get
            {
                return m_rawTemperature;
            }
        }

        /// <summary>
        /// Gets the humidity sensor status.
        /// </summary>
        public XCHumiditySensorStatus XCHumiditySensorStatus
        {
            get
            {
                return m_humidityStatus;
            }
        }

        /// <summary>
        /// Creates a new copy of the this reading.
        /// </summary>
        /// <returns>A copy of this reading.</returns>
        public override IReading Clone()
        {
            // The nested Humidity reading is passed by reference, not cloned, so the copy and the
            // original share that instance.
            return new XCHumiditySensorReading(this.ValueOf,
                this.SensorStatus,
                m_rawHumidity,
                m_rawTemperature,
                m_humidityStatus,
                m_humidity);
        }

        /// <summary>
        /// Converts the value of the current reading to its equivalent 
        /// string representation.
        /// </summary>
        public override string ToString()
        {
            // Lines are joined with Environment.NewLine, so the text differs between platforms;
            // the base reading comes first.
            StringBuilder builder = new StringBuilder();

            builder.Append(base.ToString());
            builder.Append(Environment.NewLine);
            builder.Append("XCHumiditySensorStatus: " + m_humidityStatus.ToString());
            builder.Append(Environment.NewLine);
            // The raw values use the invariant culture, so the digits do not change with the
            // user's locale.
            builder.Append("RawHumidity: " + m_rawHumidity.ToString(CultureInfo.InvariantCulture));
            builder.Append(Environment.NewLine);
            builder.Append("RawTemperature: " + m_rawTemperature.ToString(CultureInfo.InvariantCulture));

            // The humidity reading is optional: the single-value constructors pass null, and then
            // no Humidity line is written.
            if (m_humidity != null)
            {
                builder.Append(Environment.NewLine);
                builder.Append("Humidity: " + m_humidity.ToString());
            }

            return builder.ToString();
        }
    }
}
