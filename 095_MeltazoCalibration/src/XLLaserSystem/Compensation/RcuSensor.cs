using System;
using System.Globalization;
using System.Text;
using Meltazo.Calibration.Compensation;
using Meltazo.Calibration.Sensors;
using Meltazo.Calibration.XLLaserSystem.Properties;

namespace Meltazo.Calibration.XLLaserSystem.Compensation
{
    /// <summary>
    /// A sensor connection to an XC series RCU.
    /// </summary>
    public abstract class RcuSensor : EnvironmentalSensor, IDeviceInfoProvider
    {
        private Version m_firmwareVersion;
        private string m_serialNumber;
        private DateTime m_calibrationDate;

        private readonly object m_syncObject;

        protected RcuSensor(string id, EnvironmentalSensorKind kind)
            : base(id, kind)
        {
            m_syncObject = new object();
        }

        protected abstract string ProductDescription
        { get; }

        /// <summary>
        /// Calculate the sensor reading
        /// </summary>
        /// <param name="reading"></param>
        /// <param name="offset"></param>
        /// <returns></returns>
        protected abstract double CalculateReading(int reading, int offset);

        #region DeviceInfo

        private static string ManufacturerDescription
        { get { return "Meltazo plc"; } }

        /// <summary>
        /// Serial number and firmware are hidden while the sensor is not connected. The calibration
        /// date is still reported.
        /// </summary>
        private string SerialNumber
        { get { return Status == SensorStatus.OriginalSensorNotConnected ? null : m_serialNumber; } }

        private Version FirmwareVersion
        { get { return Status == SensorStatus.OriginalSensorNotConnected ? null : m_firmwareVersion; } }

        private DateTime CalibrationDate
        { get { return m_calibrationDate; } }

        #endregion

        #region CalibrationData

        private DateTime CalibrationExpirationDate
        {
            get
            {
                // Calibration is taken to be valid for 12 months from the calibration date.
                return CalibrationDate.AddMonths(12);
            }
        }

        /// <summary>
        /// Organisation responsible for the calibration
        /// </summary>
        private string CalibrationOrganization
        {
            get
            {
                return "Meltazo plc";
            }
        }

        /// <summary>
        /// The unique certificate number for the calibration
        /// </summary>
        private string CertificateNumber
        {
            get
            {
                // Build a certificate number from serial number, date and suffix
                const int SizeOfCertificate = 16;
                StringBuilder builder = new StringBuilder(SizeOfCertificate);
                builder.Append(SerialNumber);
                builder.Append("-");
                builder.Append(CalibrationDate.ToString("yyMMdd", CultureInfo.InvariantCulture));
                builder.Append("-");
                builder.Append("00");

                return builder.ToString();
            }
        }

        #endregion


        /// <summary>
        /// Updates the sensor with the supplied command.
        /// </summary>
        /// <param name="updateCommand">Command to use to update the sensor.
        /// This must be one of the <see cref="XCSensorUpdateCommand" />
        /// classes.</param>
        public override void UpdateSensor(Command updateCommand)
        {
            // Only XCSensorUpdateCommand is accepted, and its SensorUpdate must be an
            // RcuSensorUpdate, otherwise InvalidOperationException is thrown.
            XCSensorUpdateCommand xcSensorUpdateCommand = updateCommand as XCSensorUpdateCommand;
            if (xcSensorUpdateCommand == null)
            {
                throw new InvalidOperationException();
            }

            // Update the sensor information and retrieve the results
            xcSensorUpdateCommand.Execute();
            RcuSensorUpdate rcuSensorUpdate = xcSensorUpdateCommand.SensorUpdate as RcuSensorUpdate;
            if (rcuSensorUpdate == null)
            {
                throw new InvalidOperationException();
            }

            // Obtain the status of the sensor
            SensorStatus portStatus = rcuSensorUpdate.PortStatus;

            // Update sensor status
            lock (m_syncObject)
            {
                // When the port is not nominal, the previous value and device details are kept and
                // only the status changes.
                double reading = LatestReading.ValueOf;
                RcuSensorStatus rcuStatus = RcuSensorStatus.None;
                if (portStatus == SensorStatus.Nominal)
                {
                    reading = CalculateReading(rcuSensorUpdate.SensorReading, rcuSensorUpdate.SensorOffset);
                    m_firmwareVersion = rcuSensorUpdate.FirmwareVersion;
                    m_serialNumber = rcuSensorUpdate.SerialNumber;
                    m_calibrationDate = rcuSensorUpdate.CalibrationDate;
                    rcuStatus = rcuSensorUpdate.RcuSensorStatus;
                }
                LatestReading = CreateReading(reading, portStatus, rcuStatus);
            }
        }

        public override void MakeSensorUnavailable()
        {
            lock (m_syncObject)
            {
                // The last value is kept; only the status is marked as not connected.
                double reading = LatestReading.ValueOf;
                RcuSensorStatus rcuStatus = RcuSensorStatus.None;
                SensorStatus portStatus = SensorStatus.OriginalSensorNotConnected;

                LatestReading = CreateReading(reading, portStatus, rcuStatus);
            }
        }

        protected virtual RcuSensorReading CreateReading(double reading, SensorStatus portStatus, RcuSensorStatus rcuStatus)
        {
            return new RcuSensorReading(reading, portStatus, rcuStatus);
        }

        /// <summary>
        /// Gets the device information for the compensator whose sensors are being wrapped.
        /// </summary>
        public DeviceInfo DeviceInfo
        {
            get
            {
                lock (m_syncObject)
                {
                    return new DeviceInfo(ManufacturerDescription, ProductDescription, SerialNumber);
                }
            }
        }
        
        /// <summary>
        /// Gets the version information for the observed device. Empty if not connected.
        /// </summary>
        public VersionInfoDictionary VersionInfo
        {
            get
            {
                VersionInfoDictionary versionInfoDictionary = new VersionInfoDictionary();
                // The field is read once without the lock, so the null check and the add see the
                // same value.
                Version firmwareVersion = m_firmwareVersion;
                if (firmwareVersion != null)
                {
                    versionInfoDictionary.Add("Firmware", firmwareVersion);
                }

                return versionInfoDictionary;
            }
        }

        /// <summary>
        /// Gets a value indicating whether this sensor, in its last reading, advertised information about the device calibrations.
        /// </summary>
        /// <value>True if this connection, via its last reading, advertised calibration information. False otherwise.</value>
        /// <remarks>This property always returns True.</remarks>
        public bool HasCalibrationDetails
        {
            get { return true; }
        }

        /// <summary>
        /// Gets information about the calibration of the device the last time a reading was taken.
        /// </summary>
        public CalibrationInfo CalibrationInfo
        {
            get
            {
                lock (m_syncObject)
                {
                    return new CalibrationInfo(CalibrationDate, CalibrationOrganization, CertificateNumber);
                }
            }
        }
    }
}
