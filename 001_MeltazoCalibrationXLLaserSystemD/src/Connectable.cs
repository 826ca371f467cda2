namespace Meltazo.Calibration.XLLaserSystem.DX10Sdk
{
    /// <summary>
    /// Container class representing all connectable system devices.
    /// </summary>
    public abstract class Connectable
    {
        /// <summary>
        /// Gets a value indicating if the laser is connected.
        /// This function is available when the device is Connected.
        /// </summary>
        public abstract bool IsConnected { get; }

        /// <summary>
        /// Connects to the laser.
        /// This function is available when the device is unconnected.
        /// </summary>
        /// <param name="serialNumber">The serial number of the laser to connect to.</param>
        /// <returns>TRUE if the laser connects.</returns>
        public abstract bool Connect(string serialNumber);

        /// <summary>
        /// Disconnects the laser.
        /// This function is available when the device is connected.
        /// </summary>
        public abstract void Disconnect();
    }
}
