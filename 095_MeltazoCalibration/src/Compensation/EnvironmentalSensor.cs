using Meltazo.Calibration.Sensors;

namespace Meltazo.Calibration.Compensation
{
    /// <summary>
    /// One sensor of a weather station, named by its port id, with the latest reading it gave.
    /// </summary>
    public abstract class EnvironmentalSensor
    {
        protected EnvironmentalSensor(string id, EnvironmentalSensorKind kind)
        {
            Id = id;
            Kind = kind;
        }

        public string Id { get; private set; }

        public EnvironmentalSensorKind Kind { get; private set; }

        public SensorReading LatestReading { get; protected set; }

        /// <summary>
        /// The status of the latest reading; NotAvailable before the first one.
        /// </summary>
        public SensorStatus Status
        {
            get { return LatestReading == null ? SensorStatus.NotAvailable : LatestReading.SensorStatus; }
        }

        /// <summary>
        /// Reads the sensor through the command and takes its result as the latest reading.
        /// </summary>
        public abstract void UpdateSensor(Command updateCommand);

        /// <summary>
        /// Keeps the last value but marks the sensor as no longer connected.
        /// </summary>
        public abstract void MakeSensorUnavailable();
    }
}
