/*
 * Holds a device's identity, an optional calibration record and a version-info dictionary, and can
 * copy all three from any other IDeviceInfoProvider. Whether calibration is present is tracked by
 * a separate flag rather than by comparing with CalibrationInfo.Null, so a provider may carry a
 * default-valued calibration and still report it.
 */
using System;

namespace Meltazo.Calibration
{
    [Serializable]
    public class DeviceInfoProvider : IDeviceInfoProvider
    {
        private DeviceInfo m_deviceInfo;
        private CalibrationInfo m_calibrationInfo;
        /// <summary>
        /// Set only by the two-argument constructor, by the copy constructor when the source has
        /// details, or by the CalibrationInfo setter; nothing clears it.
        /// </summary>
        private bool m_hasCalibrationDetails;
        private VersionInfoDictionary m_versionInfo;

        public DeviceInfoProvider()
        {
            m_versionInfo = new VersionInfoDictionary();
        }

        public DeviceInfoProvider(DeviceInfo deviceInfo)
        {
            m_deviceInfo = deviceInfo;
            m_versionInfo = new VersionInfoDictionary();
        }

        public DeviceInfoProvider(DeviceInfo deviceInfo, CalibrationInfo calibrationInfo)
        {
            m_deviceInfo = deviceInfo;
            m_calibrationInfo = calibrationInfo;
            m_hasCalibrationDetails = true;
            m_versionInfo = new VersionInfoDictionary();
        }

        public DeviceInfoProvider(IDeviceInfoProvider provider)
        {
            if (provider == null)
            {
                throw new ArgumentNullException("provider");
            }
            m_deviceInfo = provider.DeviceInfo;
            // The source's CalibrationInfo getter may throw when it has no details, as this type's
            // own getter does, so it is read only after this check.
            if (provider.HasCalibrationDetails)
            {
                m_hasCalibrationDetails = true;
                m_calibrationInfo = provider.CalibrationInfo;
            }
            // Builds a new VersionInfoDictionary from the source's rather than keeping a reference
            // to the source's instance.
            m_versionInfo = new VersionInfoDictionary(provider.VersionInfo);
        }

        public DeviceInfo DeviceInfo
        {
            get
            {
                return m_deviceInfo;
            }
            set
            {
                m_deviceInfo = value;
            }
        }

        public VersionInfoDictionary VersionInfo
        {
            get
            {
                return m_versionInfo;
            }
        }

        public bool HasCalibrationDetails
        {
            get
            {
                return m_hasCalibrationDetails;
            }
        }

        public CalibrationInfo CalibrationInfo
        {
            get
            {
                // Throws NotSupportedException when no calibration was ever supplied; callers
                // should test HasCalibrationDetails first.
                if (!m_hasCalibrationDetails)
                {
                    throw new NotSupportedException();
                }
                return m_calibrationInfo;
            }
            set
            {
                m_calibrationInfo = value;
                m_hasCalibrationDetails = true;
            }
        }
    }
}
