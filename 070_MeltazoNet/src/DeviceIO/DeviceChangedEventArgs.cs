using System;

namespace Meltazo.Net.DeviceIO
{
    /// <summary>
    /// Event arguments describing a device that was attached or detached.
    /// </summary>
    public class DeviceChangedEventArgs : EventArgs
    {
        #region Constructors

        /// <summary>
        /// Values are stored as given. deviceName is not checked and may be null or empty, and
        /// neither value changes afterwards.
        /// </summary>
        public DeviceChangedEventArgs(Guid guid, string deviceName)
        {
            m_guid = guid;
            m_deviceName = deviceName;
        }

        #endregion

        #region Public Properties

        /// <summary>
        /// Interface class GUID of the device.
        /// </summary>
        public Guid ClassGuid
        {
            get { return m_guid; }
        }

        /// <summary>
        /// Path name of the device.
        /// </summary>
        public string DeviceName
        {
            get { return m_deviceName; }
        }

        #endregion

        #region Private Variables
        private string m_deviceName;
        private Guid m_guid;
        #endregion
    }
}
