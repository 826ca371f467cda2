namespace Meltazo.Calibration.XLLaserSystem.DX10Sdk
{
    /// <summary>
    /// Defines an event args class containing the XL laser status at the time of the event.
    /// </summary>
    public class LaserStatusChangedEventArgs : System.EventArgs
    {
        /// <summary>
        /// Set only in the constructor, so the status a handler reads is the one captured when the
        /// event was raised, even if the laser changes again later.
        /// </summary>
        private readonly XLStatus status;

        /// <summary>
        /// Gets the new XL Indigo status.
        /// </summary>
        public XLStatus Status
        {
            get
            {
                return this.status;
            }
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="LaserStatusChangedEventArgs"/> class.
        /// </summary>
        /// <param name="newStatus">The new XL Indigo status.</param>
        public LaserStatusChangedEventArgs(XLStatus newStatus)
        {
            this.status = newStatus;
        }
    }

    /// <summary>
    /// Defines an event args class containing the XC weather station status at the time of the event.
    /// </summary>
    public class WeatherStationStatusChangedEventArgs : System.EventArgs
    {
        /// <summary>
        /// Readonly like the laser args: each event carries a fixed snapshot of the weather station
        /// status, not a live view of it.
        /// </summary>
        private readonly XCStatus status;

        /// <summary>
        /// Gets the new XC-80 Weather Station status.
        /// </summary>
        public XCStatus Status
        {
            get
            {
                return this.status;
            }
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="WeatherStationStatusChangedEventArgs"/> class.
        /// </summary>
        /// <param name="newStatus">The new XC-80 Weather Station status.</param>
        public WeatherStationStatusChangedEventArgs(XCStatus newStatus)
        {
            this.status = newStatus;
        }
    }
}
