/*
 * Pairs a piece of equipment's kind with its device and calibration details and exposes them
 * read-only through the same provider interface it receives. The constructor rebuilds a new
 * provider from the incoming one's DeviceInfo and, when present, its CalibrationInfo, so later
 * reads go through that new object rather than the caller's.
 */
using System;

namespace Meltazo.Calibration.Valrevia.Model.Library
{
    /// <summary>
    /// A Value Object to describe a peice of equipment used in a calibration with device information and calibration
    /// information attatched.  
    /// </summary>
    public class EquipmentItem : IDeviceInfoProvider, ICloneable
    {
        #region Fields
        private string m_kind;
        private IDeviceInfoProvider m_provider;
        #endregion

        #region Construction and Destruction
        public EquipmentItem( string kind, IDeviceInfoProvider provider ) {
            m_kind = kind;

            // The provider must not be null, because it is read here without a check. Calibration
            // info is carried over only when the source reports calibration details.
            if ( provider.HasCalibrationDetails ) {
                m_provider = new DeviceInfoProvider( provider.DeviceInfo, provider.CalibrationInfo );
            } else {
                m_provider = new DeviceInfoProvider( provider.DeviceInfo );
            }
        }
        #endregion

        #region Properties
        public CalibrationInfo CalibrationInfo {
            get {
                return m_provider.CalibrationInfo;
            }
        }

        public DeviceInfo DeviceInfo {
            get {
                return m_provider.DeviceInfo;
            }
        }

        public bool HasCalibrationDetails {
            get {
                return m_provider.HasCalibrationDetails;
            }
        }

        public string Kind {
            get {
                return m_kind;
            }
        }

        public VersionInfoDictionary VersionInfo {
            get {
                return m_provider.VersionInfo;
            }
        }
        #endregion

        #region Clone
        public object Clone() {
            // The clone shares the same inner provider object with the original.
            return MemberwiseClone();
        }
        #endregion
    }
}
