namespace Meltazo.Calibration.Laser
{
    using System;
    using Meltazo.Calibration.Sensors;
    using Meltazo.Calibration.Utility;

    /// <summary>
    /// A convenience class to represent the position and angle readings from an XM-60.
    /// </summary>
    public class XM60Readings
    {
        /// <summary>
        /// Used to label the reading for translation X.
        /// </summary>
        public const string XTranslation = "Tx";

        /// <summary>
        /// Used to label the reading for translation Y.
        /// </summary>
        public const string YTranslation = "Ty";

        /// <summary>
        /// Used to label the reading for translation Z.
        /// </summary>
        public const string ZTranslation = "Tz";

        /// <summary>
        /// Used to label the reading for roll.
        /// </summary>
        public const string XRotation = "Rx";

        /// <summary>
        /// Used to label the reading for pitch.
        /// </summary>
        public const string YRotation = "Ry";

        /// <summary>
        /// Used to label the reading for yaw.
        /// </summary>
        public const string ZRotation = "Rz";

        /// <summary>
        /// Initializes a new instance of the <see cref="XM60Readings"/> class.
        /// </summary>
        /// <param name="tx">
        /// Translation X.
        /// </param>
        /// <param name="ty">
        /// Translation Y.
        /// </param>
        /// <param name="tz">
        /// Translation Z.
        /// </param>
        /// <param name="rx">
        /// Roll.
        /// </param>
        /// <param name="ry">
        /// Pitch.
        /// </param>
        /// <param name="rz">
        /// Yaw.
        /// </param>
        public XM60Readings(LaserSensorReading tx, LaserSensorReading ty, LaserSensorReading tz, 
            LaserSensorReading rx, LaserSensorReading ry, LaserSensorReading rz)
            : this(tx, ty, tz, rx, ry, rz, TimeSpan.MaxValue)
        {
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="XM60Readings"/> class.
        /// </summary>
        /// <param name="tx">
        /// Translation X.
        /// </param>
        /// <param name="ty">
        /// Translation Y.
        /// </param>
        /// <param name="tz">
        /// Translation Z.
        /// </param>
        /// <param name="rx">
        /// Roll.
        /// </param>
        /// <param name="ry">
        /// Pitch.
        /// </param>
        /// <param name="rz">
        /// Yaw.
        /// </param>
        /// <param name="timestamp">
        /// The point in time the readings were taken.
        /// </param>
        public XM60Readings(LaserSensorReading tx, LaserSensorReading ty, LaserSensorReading tz,
            LaserSensorReading rx, LaserSensorReading ry, LaserSensorReading rz, TimeSpan timestamp)
        {
            // Null readings are stored as given, and SummaryStatus then throws
            // NullReferenceException.
            this.Tx = tx;
            this.Ty = ty;
            this.Tz = tz;
            this.Rx = rx;
            this.Ry = ry;
            this.Rz = rz;
            // The short constructor passes TimeSpan.MaxValue, which means no timestamp was
            // supplied, while Zero and NaN use 0 ticks.
            this.Timestamp = timestamp;
        }

        /// <summary>
        /// Gets an instance of <see cref="XM60Readings"/> where all starting pose measurements are zero for a reference alignment task.
        /// </summary>
        public static XM60Readings Zero
        {
            get
            {
                // Builds new instances on every access, so callers may not rely on reference
                // equality between two calls.
                return
                    new XM60Readings(
                        new LaserSensorReading(XTranslation, 0, LaserErrorStatus.None, UnitNames.Metres), 
                        new LaserSensorReading(YTranslation, 0, LaserErrorStatus.None, UnitNames.Metres), 
                        new LaserSensorReading(ZTranslation, 0, LaserErrorStatus.None, UnitNames.Metres),
                        new LaserSensorReading(XRotation, 0, LaserErrorStatus.None, UnitNames.Radians), 
                        new LaserSensorReading(YRotation, 0, LaserErrorStatus.None, UnitNames.Radians), 
                        new LaserSensorReading(ZRotation, 0, LaserErrorStatus.None, UnitNames.Radians),
                        TimeSpan.FromTicks(0));
            }
        }

        /// <summary>
        /// Gets an instance of <see cref="XM60Readings"/> where all starting pose measurements are invaid NaNs for a reference alignment task.
        /// </summary>
        public static XM60Readings NaN
        {
            get
            {
                // Each axis is NotAvailable with a NaN value, and its validity follows the
                // NotReady bits of that status.
                return new XM60Readings(
                    new LaserSensorReading(XTranslation, Double.NaN, LaserErrorStatus.NotAvailable, UnitNames.Metres),
                    new LaserSensorReading(YTranslation, Double.NaN, LaserErrorStatus.NotAvailable, UnitNames.Metres),
                    new LaserSensorReading(ZTranslation, Double.NaN, LaserErrorStatus.NotAvailable, UnitNames.Metres),
                    new LaserSensorReading(XRotation, Double.NaN, LaserErrorStatus.NotAvailable, UnitNames.Radians),
                    new LaserSensorReading(YRotation, Double.NaN, LaserErrorStatus.NotAvailable, UnitNames.Radians),
                    new LaserSensorReading(ZRotation, Double.NaN, LaserErrorStatus.NotAvailable, UnitNames.Radians),
                    TimeSpan.FromTicks(0));
            }
        }

        /// <summary>
        /// Gets a value indicating translation X.
        /// </summary>
        public LaserSensorReading Tx { get; private set; }

        /// <summary>
        /// Gets a value indicating translation Y.
        /// </summary>
        public LaserSensorReading Ty { get; private set; }

        /// <summary>
        /// Gets a value indicating translation Z.
        /// </summary>
        public LaserSensorReading Tz { get; private set; }

        /// <summary>
        /// Gets a value indicating roll.
        /// </summary>
        public LaserSensorReading Rx { get; private set; }

        /// <summary>
        /// Gets a value indicating pitch.
        /// </summary>
        public LaserSensorReading Ry { get; private set; }

        /// <summary>
        /// Gets a value indicating yaw.
        /// </summary>
        public LaserSensorReading Rz { get; private set; }

        /// <summary>
        /// Gets a value indicating the time at which the reading took place.
        /// </summary>
        public TimeSpan Timestamp { get; private set; }

        /// <summary>
        /// Gets the aggregate status of all readings.
        /// </summary>
        public LaserErrorStatus SummaryStatus { 
            get
            {
                // A bitwise OR of all six statuses; a flag set on any single axis shows up in the
                // summary.
                return Tx.SensorStatus | Ty.SensorStatus | Tz.SensorStatus
                    | Rx.SensorStatus | Ry.SensorStatus | Rz.SensorStatus;
            }
        }
    }
}
