using System;
using Meltazo.Calibration.Sensors;

namespace Meltazo.Calibration.XLLaserSystem.Compensation
{
    /// <summary>
    /// XL sensor reading
    /// </summary>
    [Serializable]
    public class RcuSensorReading : SensorReading
    {
        /// <summary>
        /// Construct the default <see cref="RcuSensorReading"/>.
        /// </summary>
        public RcuSensorReading()
            :
            this(0.0)
        {
        }

        /// <summary>
        /// Construct a new <see cref="RcuSensorReading"/> from values.
        /// </summary>
        /// <param name="valueOf">The value of the sensor.</param>
        public RcuSensorReading(double valueOf)
            :
            this(valueOf, SensorStatus.NotCalibrated, RcuSensorStatus.None)
        {
        }

        /// <summary>
        /// Construct a new <see cref="RcuSensorReading"/> from values.
        /// </summary>
        /// <param name="valueOf">The value of the sensor.</param>
        /// <param name="status">XL Sensor compensation status.</param>
        /// <param name="rcuStatus">RCU Sensor compensation status.</param>
        public RcuSensorReading(double valueOf, SensorStatus status, RcuSensorStatus rcuStatus)
            :
            base(valueOf, status)
        {
            m_rcuStatus = rcuStatus;
        }

        /// <inheritdoc/>
        public override string ToString()
        {
            System.Text.StringBuilder s = new System.Text.StringBuilder();
            s.Append(base.ToString());
            s.Append(System.Environment.NewLine);
            s.Append("RcuSensorStatus: " + this.RcuSensorStatus.ToString());
            return s.ToString();
        }

        /// <summary>
        /// Gets the RCU sensor reading quality.
        /// </summary>
        public RcuSensorStatus RcuSensorStatus
        {
            get
            {
                return (m_rcuStatus);
            }
        }

        /// <inheritdoc/>
        public override IReading Clone()
        {
            // The copy is built from the three stored values, so it keeps the RCU status as well
            // as the base status.
            return new RcuSensorReading(ValueOf, SensorStatus, RcuSensorStatus);
        }

        RcuSensorStatus m_rcuStatus;
    }
}
