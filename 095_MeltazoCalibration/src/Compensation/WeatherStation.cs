using System;
using System.Runtime.CompilerServices;

using Meltazo.Calibration;

namespace Meltazo.Calibration.Compensation
{
    // The readings of this older generation carry a sensor status: 061's SensorReading.
    using Reading = Meltazo.Calibration.Sensors.SensorReading;
    /// <summary>
    /// Defines a common base for weather station implementations.
    /// </summary>
    public abstract class WeatherStation : IDisposable
    {
        #region Reading Stations

        /// <summary>
        /// Gets a value that indicates whether the <see cref="WeatherStation"/> supports reading material temperatures.
        /// </summary>
        public virtual Boolean SupportsMaterialTemperature
        {
            // This defaults to false. A derived class that returns true must also override
            // MaterialTemperature and AverageMaterialTemperature, because the base versions always
            // throw.
            get
            {
                return false;
            }
        }

        /// <summary>
        /// Gets a collection that represents the material temperature reading from the <see cref="WeatherStation"/> device.
        /// </summary>
        /// <remarks>
        /// <para>This property throws an <see cref="InvalidOperationException"/> if the
        /// <see cref="WeatherStation"/> object does not support material temperature.</para>
        /// <para>A reading will not be reported if the <see cref="WeatherStation"/> implementation
        /// does not support the particular material sensor type. For example, even if a weather station
        /// supports material temperature, it will not report readings from material sensors that it
        /// does not support.</para>
        /// </remarks>
        public virtual System.Collections.Generic.IList<Reading> MaterialTemperature
        {
            get
            {
                // Callers must check SupportsMaterialTemperature before reading this, because the
                // base class always throws.
                throw new InvalidOperationException();
            }
        }

        /// <summary>
        /// Gets a value that represents the average of all material temperature readings from the <see cref="WeatherStation"/> device.
        /// </summary>
        /// <remarks>
        /// <para>This property throws an <see cref="InvalidOperationException"/> if the
        /// <see cref="WeatherStation"/> object does not support material temperature.</para>
        /// </remarks>
        public virtual Reading AverageMaterialTemperature
        {
            get
            {
                throw new InvalidOperationException();
            }
        }

        #endregion

        #region WeatherStation Events

        /// <summary>
        /// Occurs when the weather station receives a new environmental sensor reading.
        /// </summary>
        public event EventHandler<EnvironmentalSensorReadingReceivedEventArgs> SensorReadingReceived
        {
            // Synchronized locks on this instance, so add and remove are serialized against each
            // other. That lock also blocks any other code that locks on the same object.
            [MethodImpl(MethodImplOptions.Synchronized)]
            add
            {
                SensorReadingReceivedEvent += value;
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            remove
            {
                SensorReadingReceivedEvent -= value;
            }
        }

        /// <summary>
        /// Occurs when the weather station connection status changes.
        /// </summary>
        public event EventHandler<ConnectionStatusChangedEventArgs> ConnectionStatusChanged
        {
            [MethodImpl(MethodImplOptions.Synchronized)]
            add
            {
                ConnectionStatusChangedEvent += value;
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            remove
            {
                ConnectionStatusChangedEvent -= value;
            }
        }

        /// <summary>
        /// Signals that the <see cref="WeatherStation"/> object received a new reading.
        /// </summary>
        /// <param name="sensor">One of the <see cref="EnvironmentalSensor"/> values.</param>
        protected void OnSensorReadingReceived (EnvironmentalSensor sensor)
        {
            // Copying to a local means an unsubscribe on another thread between the null check and
            // the call cannot cause a NullReferenceException.
            EventHandler<EnvironmentalSensorReadingReceivedEventArgs> received = SensorReadingReceivedEvent;

            if (received != null)
            {
                received(this, new EnvironmentalSensorReadingReceivedEventArgs(sensor));
            }
        }

        /// <summary>
        /// Signals that the <see cref="WeatherStation"/> object connection status changed.
        /// </summary>
        protected void OnConnectionStatusChanged ()
        {
            EventHandler<ConnectionStatusChangedEventArgs> changed = ConnectionStatusChangedEvent;

            if (changed != null)
            {
                // ConnectionStatus is read at the moment the event is raised, so a derived class
                // must update its status before calling this.
                changed(this, new ConnectionStatusChangedEventArgs(ConnectionStatus));
            }
        }

        #endregion

        #region Public Properties

        /// <summary>
        /// Gets a value that indicates whether the <see cref="WeatherStation"/> object is connected to a weather station device.
        /// </summary>
        public abstract ConnectionStatus ConnectionStatus
        {
            get;
        }

        /// <summary>
        /// Gets a value that represents the ambient air temperature reading from the <see cref="WeatherStation"/> device.
        /// </summary>
        public abstract Reading AirTemperature
        {
            get;
        }

        /// <summary>
        /// Gets a value that represents the air pressure reading from the <see cref="WeatherStation"/> device.
        /// </summary>
        public abstract Reading AirPressure
        {
            get;
        }

        /// <summary>
        /// Gets a value that represents the air humidity reading from the <see cref="WeatherStation"/> device.
        /// </summary>
        public abstract Reading AirHumidity
        {
            get;
        }

        /// <summary>
        /// Gets a value that represents the partial pressure of water vapor in air value from the <see cref="WeatherStation"/> device.
        /// </summary>
        public abstract Reading PartialPressureOfWaterVapor
        {
            get;
        }

        #endregion

        #region Public Methods

        /// <summary>
        /// Connects the <see cref="WeatherStation"/> object to a weather station device.
        /// </summary>
        public abstract Boolean Connect ();

        /// <summary>
        /// Disconnects the <see cref="WeatherStation"/> object from a weather station device.
        /// </summary>
        public abstract void Disconnect ();

        #endregion

        #region IDisposable Members

        /// <summary>
        /// Releases all resources used by the <see cref="WeatherStation"/> class.
        /// </summary>
        public void Dispose ()
        {
            Dispose(true);
            // Once Dispose has run, the finalizer is suppressed and Disconnect is not reached
            // again.
            GC.SuppressFinalize(this);
        }

        /// <summary>
        /// Releases the unmanaged resources used by the <see cref="WeatherStation"/> class and optionally releases the managed resources.
        /// </summary>
        /// <param name="disposing">
        ///   <b>true</b> to release both managed and unmanaged resources; <b>false</b> to release only unmanaged resources.
        /// </param>
        protected virtual void Dispose (Boolean disposing)
        {
            if (!disposed)
            {
                if (disposing)
                {
                    // Disconnect is called here whatever the connection state, so implementations
                    // must accept a call when already disconnected. It is never called from the
                    // finalizer path.
                    Disconnect();
                }
            }

            // Set even on the finalizer path, so Disconnect runs at most once however often
            // Dispose is called.
            disposed = true;
        }

        /// <summary>
        /// Releases the unmanaged and managed resources used by the <see cref="WeatherStation"/> class instance before it is reclaimed by garbage collection.
        /// </summary>
        ~WeatherStation ()
        {
            Dispose(false);
        }

        #endregion

        #region Private Declarations

        private Boolean disposed = false;

        private EventHandler<EnvironmentalSensorReadingReceivedEventArgs> SensorReadingReceivedEvent;
        private EventHandler<ConnectionStatusChangedEventArgs> ConnectionStatusChangedEvent;

        #endregion
    }
}
