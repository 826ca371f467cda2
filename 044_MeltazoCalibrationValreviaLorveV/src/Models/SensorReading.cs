namespace Meltazo.Calibration.Valrevia.LorveVik.Models
{
    using System;
    using System.Diagnostics.CodeAnalysis;
    using Interface;

    #region SensorReading

    /// <summary>Class SensorReading.</summary>
    /// <seealso cref="SensorReading{Double}" />
    /// <seealso cref="IReading" />
    /// <seealso cref="IReading{Double}" />
    [Serializable]
    [SuppressMessage("StyleCop.CSharp.MaintainabilityRules", "SA1402:FileMayOnlyContainASingleClass")]
    public class SensorReading : SensorReading<Double>, IReading
    {
        /// <summary>Null reading.</summary>
        public static readonly SensorReading Null = new SensorReading("Null", Double.NaN, 1);

        /// <summary>Initializes a new instance of the <see cref="SensorReading" /> class.</summary>
        public SensorReading()
            : this(Double.NaN)
        {
        }

        /// <summary>Initializes a new instance of the <see cref="SensorReading" /> class.</summary>
        /// <param name="value">The value.</param>
        public SensorReading(Double value)
            : base(value, 0)
        {
        }

        /// <summary>Initializes a new instance of the <see cref="SensorReading" /> class.</summary>
        /// <param name="value">The value.</param>
        /// <param name="status">The status.</param>
        public SensorReading(Double value, SensorStatus status)
            : base(value, (Int32)status)
        {
        }

        /// <summary>Initializes a new instance of the <see cref="SensorReading" /> class.</summary>
        /// <param name="value">The value.</param>
        /// <param name="status">The status.</param>
        public SensorReading(Double value, Int32 status)
            : base(value, status)
        {
        }

        /// <summary>Initializes a new instance of the <see cref="SensorReading" /> class.</summary>
        /// <param name="sensorName">Name of the sensor.</param>
        /// <param name="value">The value.</param>
        /// <param name="status">The status.</param>
        public SensorReading(String sensorName, Double value, Int32 status)
            : base(sensorName, value, status)
        {
        }

        /// <summary>Initializes a new instance of the <see cref="SensorReading" /> class.</summary>
        /// <param name="sensorName">Name of the sensor.</param>
        /// <param name="value">The value.</param>
        /// <param name="status">The status.</param>
        /// <param name="unit">The unit.</param>
        public SensorReading(String sensorName, Double value, Int32 status, String unit)
            : base(sensorName, value, status, unit)
        {
        }

        /// <summary>Initializes a new instance of the <see cref="SensorReading" /> class.</summary>
        /// <param name="sensorName">Name of the sensor.</param>
        /// <param name="value">The value.</param>
        /// <param name="status">The status.</param>
        /// <param name="unit">The unit.</param>
        public SensorReading(String sensorName, Double value, SensorStatus status, String unit)
            : base(sensorName, value, (Int32)status, unit)
        {
        }

        /// <summary>Gets the sensor status.</summary>
        /// <value>The sensor status.</value>
        public SensorStatus SensorStatus
        {
            get
            {
                // The stored integer status is cast straight to the enum; an unknown value comes
                // back as an unnamed enum value rather than failing.
                return ToSensorStatus(Status);
            }
        }

        /// <summary>Converts to sensorstatus.</summary>
        /// <param name="status">
        /// The status.
        /// </param>
        /// <returns>
        /// The converted status.
        /// </returns>
        public static SensorStatus ToSensorStatus(Int32 status)
        {
            // No range check is made, so any integer, including one with no named member, converts
            // without error.
            return (SensorStatus)status;
        }

        /// <summary>Clones this instance.</summary>
        /// <returns>IReading.</returns>
        public virtual IReading Clone()
        {
            // The copy carries sensor name, value, status and unit, so it stays a SensorReading
            // rather than falling back to the base type.
            return new SensorReading(this.SensorName, this.ValueOf, this.Status, this.Unit);
        }
    }
    #endregion
}

namespace Meltazo.Calibration.Valrevia.LorveVik.Models
{
    using System;
    using Interface;

    /// <summary>A reading of a named sensor with its status and unit.</summary>
    [Serializable]
    public class SensorReading<T> : Reading<T>
    {
        public SensorReading(T value, int status)
            : this(null, value, status)
        {
        }

        public SensorReading(string sensorName, T value, int status)
            : this(sensorName, value, status, null)
        {
        }

        public SensorReading(string sensorName, T value, int status, string unit)
            : base(value, status == 0)
        {
            SensorName = sensorName;
            Status = status;
            Unit = unit;
        }

        public string SensorName { get; private set; }

        public int Status { get; private set; }

        public string Unit { get; private set; }

        public override IReading<T> Clone()
        {
            return new SensorReading<T>(SensorName, ValueOf, Status, Unit);
        }
    }
}
