using System;
using System.Diagnostics.CodeAnalysis;
using System.Linq;
using Meltazo.Calibration.XLLaserSystem.Properties;
using Meltazo.Calibration.Compensation;
using Meltazo.Calibration.Sensors;
using Meltazo.Calibration.Data;
using Meltazo.IO.ChannelFilters;

namespace Meltazo.Calibration.Instrumentation {
    /// <summary>
    /// The main class/interface to XL-80 function library.
    /// </summary>
    [SuppressMessage("Microsoft.Naming", "CA1709:IdentifiersShouldBeCasedCorrectly", MessageId = "XL", Justification = "It is a proper Meltazo instrument name.")]
    public abstract class Instrument : IDeviceInfoProvider, IDisposable {

        private ConnectionStatus m_connectionStatus;
        private IDeviceInfoProvider m_deviceInfo;
        private EnvironmentalRecord m_environment;
        private bool m_disposed;

        private MeasurementParameters m_measurementParameters;

        #region Constructor/Disposer and Finalizer

        /// <summary>
        /// Initializes a new instance of the <see cref="Instrument"/> class.
        /// </summary>
        /// <param name="measurementParameters">The measurement parameters.</param>
        protected Instrument(MeasurementParameters measurementParameters) {

            // Stored as given. The null and supported-kind checks of the MeasurementParameters
            // setter are not applied here, because IsMeasurementKindSupported is abstract.
            this.m_measurementParameters = measurementParameters;
            // The instrument starts without a device (Detached, the state XLInstrument.Connect
            // connects from), and no ConnectionStatusChanged event is raised for this initial value.
            this.m_connectionStatus = ConnectionStatus.Detached;
            // These defaults are written straight into the field rather than through
            // ResetEnvironment. That route would call the virtual OnEnvironmentUpdated before any
            // derived constructor has run. They must be kept in step with the values in
            // ResetEnvironment.
            this.m_environment = new EnvironmentalRecord();
            this.m_environment["AirTemperature"] = new SensorReading(20.0);
            this.m_environment["AirPressure"] = new SensorReading(101325.0);
            this.m_environment["AirHumidity"] = new SensorReading(50.0);
            // The partial pressure of water vapour is derived from humidity and temperature, in
            // that argument order, and must match the humidity and temperature stored above.
            // SetEnvironment and ResetEnvironment make the same call in the same order.
            double partialPressureOfwaterVapor = Edlen.GetPartialPressureOfWaterVapor(50.0, 20.0);
            this.m_environment["PartialPressureOfWaterVapor"] = new SensorReading(partialPressureOfwaterVapor);
        }

        /// <summary>
        /// Releases unmanaged and - optionally - managed resources.
        /// </summary>
        public void Dispose() {

            this.Dispose(true);
            // Prevents the finalizer from running Dispose(false) after an explicit Dispose.
            GC.SuppressFinalize(this);
        }

        /// <summary>
        /// Releases unmanaged and - optionally - managed resources.
        /// </summary>
        /// <param name="disposing">
        /// <c>true</c> to release both managed and unmanaged resources; <c>false</c> to release only unmanaged resources.
        /// </param>
        protected virtual void Dispose(bool disposing) {

            // Disconnect runs at most once, and only on an explicit Dispose. On the finalizer path
            // other managed objects may already have been finalized.
            if (!this.m_disposed) {
                if (disposing) {
                    this.Disconnect();
                }
            }

            // Set on both paths, so a later Dispose after finalization, or a second Dispose, does
            // nothing.
            this.m_disposed = true;
        }

        /// <summary>
        /// Finalizes an instance of the <see cref="Instrument"/> class.
        /// </summary>
        [SuppressMessage("Microsoft.Usage", "CA1816:CallGCSuppressFinalizeCorrectly", Justification = "RetiredObject.Dispose calls GC.SuppressFinalize.")]
        ~Instrument() {

            // Runs only when Dispose was never called, and never disconnects.
            this.Dispose(false);
        }

        #endregion

        #region Events

        /// <summary>
        /// Occurs when the XLLaserSystem.ConnectionStatus changes.
        /// </summary>
        public event EventHandler<ConnectionStatusChangedEventArgs> ConnectionStatusChanged;

        /// <summary>
        /// Called when environment updated.
        /// </summary>
        /// <returns></returns>
        protected virtual Reading OnEnvironmentUpdated() {
            // The base returns null, so both SetEnvironment overloads and ResetEnvironment return
            // null unless a derived class overrides this.
            return null;
        }

        /// <summary>
        /// Called when [connection status changed].
        /// </summary>
        protected void OnConnectionStatusChanged() {
            // The handler is copied to a local first. A subscriber removed between the null check
            // and the call then cannot cause a NullReferenceException.
            EventHandler<ConnectionStatusChangedEventArgs> h = this.ConnectionStatusChanged;
            if (h != null) {
                // The event carries the status at the moment it is raised, not the value passed to
                // any earlier setter call.
                h(this, new ConnectionStatusChangedEventArgs(this.ConnectionStatus));
            }
        }

        #endregion

        #region Connect/Disconnect methods

        /// <summary>
        /// Connects using the specified filter
        /// </summary>
        /// <param name="filter">The filter <see cref="ChannelFilter"/></param>
        /// <returns><c>true</c> if XLLaserSystem is connected to a supported instrument.</returns>
        public abstract Boolean Connect(ChannelFilter filter);

        /// <summary>
        /// Connects to the specified resource.
        /// </summary>
        /// <param name="resourceName">The resource name.</param>
        /// <param name="filter">The filter.</param>
        /// <returns><c>true</c> if XLLaserSystem is connected to a supported instrument.</returns>
        public abstract Boolean Connect(string resourceName, ChannelFilter filter);

        /// <summary>
        /// Disconnects from the instrument.
        /// </summary>
        public abstract void Disconnect();

        /// <summary>
        /// Restarts the communications.
        /// </summary>
        public abstract void RestartCommunications();

        #endregion

        /// <summary>
        /// Gets the connection status of the class.
        /// </summary>
        /// <value>The connection status.</value>
        public ConnectionStatus ConnectionStatus {
            get {
                return this.m_connectionStatus;
            }
            protected set {
                // Setting the status does not raise ConnectionStatusChanged. A derived class must
                // call OnConnectionStatusChanged after changing it, or subscribers miss the
                // change.
                this.m_connectionStatus = value;
            }
        }



        /// <summary>
        /// Gets the latest environmental record (if assigned).
        /// </summary>
        /// <value>The latest environmental record.</value>
        public EnvironmentalRecord EnvironmentalRecord {
            get {
                return this.m_environment;
            }
        }

        /// <summary>
        /// Sets the environment using a record type. Returns reset required value.
        /// </summary>
        /// <param name="record">The environmental record.</param>
        /// <returns>Reset required value.</returns>
        public Reading SetEnvironment(EnvironmentalRecord record) {

            // The record is stored before OnEnvironmentUpdated runs, so an override sees the new
            // values. No null check is made here.
            this.m_environment = record;
            return this.OnEnvironmentUpdated();
        }

        /// <summary>
        /// Sets the environment using discrete readings. Returns reset required value.
        /// </summary>
        /// <param name="airTemperature">Air temperature reading.</param>
        /// <param name="airPressure">Air pressure reading.</param>
        /// <param name="airHumidity">Air humidity reading.</param>
        /// <returns>Reset required value.</returns>
        public Reading SetEnvironment(double airTemperature, double airPressure, double airHumidity) {

            EnvironmentalRecord rec = new EnvironmentalRecord();

            rec.AirTemperature = new SensorReading(airTemperature);
            rec.AirPressure = new SensorReading(airPressure);
            rec.AirHumidity = new SensorReading(airHumidity);
            // Only humidity and temperature feed the partial pressure. The air pressure reading
            // does not affect it.
            double pressurePartial = Meltazo.Calibration.Compensation.Edlen.GetPartialPressureOfWaterVapor(airHumidity, airTemperature);
            rec.PartialPressureOfWaterVapor = new SensorReading(pressurePartial);

            return this.SetEnvironment(rec);
        }

        /// <summary>
        /// Resets the environment to default values (20C, 101325Pa, and 50% humidity)
        /// </summary>
        /// <returns>ResetRequired value.</returns>
        public Reading ResetEnvironment() {

            EnvironmentalRecord rec = new EnvironmentalRecord();

            rec.AirTemperature = new SensorReading(20.0);
            rec.AirPressure = new SensorReading(101325.0);
            rec.AirHumidity = new SensorReading(50.0);
            // Same defaults and derivation as the constructor: 20 °C, 101325 Pa, 50 % humidity.
            double distance_pwv = Meltazo.Calibration.Compensation.Edlen.GetPartialPressureOfWaterVapor(50.0, 20.0);
            rec.PartialPressureOfWaterVapor = new SensorReading(distance_pwv);

            return this.SetEnvironment(rec);
        }

        /// <summary>
        /// Gets a value indicating whether XLLaserSystem Interferometer is in error.
        /// </summary>
        /// <value><c>true</c> if interferometer is in error; otherwise, <c>false</c>.</value>
        public abstract bool InError {
            get;
        }

        /// <summary>
        /// Clears the errors if this instrument reports errors or ignores the errors if it doesn't report errors.
        /// </summary>
        public abstract void ClearErrors();

        /// <summary>
        /// Gets a value indicating whether there are errors that need clearing.
        /// </summary>
        /// <value><c>true</c> if there are errors that need clearing; otherwise, <c>false</c>.</value>
        public abstract bool IsClearErrorRequired {
            get;
        }

        /// <summary>
        /// Gets the measurement parameters used for loading, saving and creating new instances of a measument instrument.
        /// </summary>
        /// <value>The measurement parameters.</value>
        public MeasurementParameters MeasurementParameters {
            get {
                return this.m_measurementParameters;
            }
            set {
                // Both checks run before assignment, so on either exception the previous
                // parameters stay in place.
                if (value == null) {
                    throw new ArgumentNullException("value");
                }
                if (!this.IsMeasurementKindSupported(value.MeasurementKind)) {
                    throw new ArgumentException(Resources.Argument_MeasurementKindNotSupported);
                }
                m_measurementParameters = value;
            }
        }


        /// <summary>
        /// Determines whether instrument supports the specified measurement kind.
        /// </summary>
        /// <param name="kind">The kind.</param>
        /// <returns><c>true</c> if supported; otherwise, <c>false</c>.</returns>
        public abstract bool IsMeasurementKindSupported(MeasurementKind kind);

        /// <summary>
        /// Gets a value indicating whether the instrument is position needs resetting.
        /// </summary>
        /// <value>
        /// <c>true</c> if the position value needs resetting; otherwise, <c>false</c>.
        /// </value>
        public abstract bool IsResetPositionRequired {
            get;
        }

        /// <summary>
        /// Resets the position of the instrument.
        /// </summary>
        public abstract void ResetPosition();

        /// <summary>
        /// Gets the device info of the connected instrument, if available.
        /// </summary>
        /// <value>The device info.</value>
        /// <exception cref="InvalidOperationException">If provider has not yet been assigned for this instrument.</exception>
        public DeviceInfo DeviceInfo {
            get {
                // Throws until a derived class has passed a non-null provider to
                // SetDeviceInfoProvider. The same rule holds for VersionInfo,
                // HasCalibrationDetails and CalibrationInfo.
                if (this.m_deviceInfo == null) {
                    throw new InvalidOperationException();
                }
                return m_deviceInfo.DeviceInfo;
            }
        }

        /// <summary>
        /// Gets the version info of the connected instrument, if available.
        /// </summary>
        /// <value>The version info.</value>
        /// <exception cref="InvalidOperationException">If provider has not yet been assigned for this instrument.</exception>
        public VersionInfoDictionary VersionInfo {
            get {
                if (this.m_deviceInfo == null) {
                    throw new InvalidOperationException();
                }
                return m_deviceInfo.VersionInfo;
            }
        }

        /// <summary>
        /// Gets a value indicating whether this XLLaserSystem has additional calibration details.
        /// </summary>
        /// <value><c>true</c> if this XLLaserSystem has additional calibration details; otherwise, <c>false</c>.</value>
        /// <exception cref="InvalidOperationException">If provider has not yet been assigned for this instrument.</exception>
        public bool HasCalibrationDetails {
            get {
                if (this.m_deviceInfo == null) {
                    throw new InvalidOperationException();
                }
                return m_deviceInfo.HasCalibrationDetails;
            }
        }

        /// <summary>
        /// Gets the calibration info of the connected instrument, if available.
        /// </summary>
        /// <value>The calibration info.</value>
        /// <exception cref="InvalidOperationException">If provider has not yet been assigned for this instrument.</exception>
        public CalibrationInfo CalibrationInfo {
            get {
                if (this.m_deviceInfo == null) {
                    throw new InvalidOperationException();
                }
                return m_deviceInfo.CalibrationInfo;
            }
        }

        /// <summary>
        /// Assigns the instrument's device information provider.
        /// </summary>
        /// <param name="value">The value.</param>
        protected void SetDeviceInfoProvider(IDeviceInfoProvider value) {
            // Null is accepted and puts the device, version and calibration properties back into
            // their throwing state.
            this.m_deviceInfo = value;
        }
    }
}
