/*
 * Supplies device and calibration details through settable properties, with a static factory that
 * builds a provider filled with fixed sample device data.
 */
using System;
using System.Diagnostics.CodeAnalysis;

namespace Meltazo.Calibration.Valrevia.Domain.Model
{
    [ExcludeFromCodeCoverage]
    public class ModelDeviceInfoProvider : IDeviceInfoProvider
    {
        #region other static code fragments

        /// <summary>
        /// Only the device name comes from the caller; the manufacturer, model, serial number and
        /// calibration record are fixed, while HasCalibrationDetails stays false and VersionInfo
        /// stays null.
        /// </summary>
        public static ModelDeviceInfoProvider GetDummyDeviceInfoProvider(string deviceName)
        {
            return new ModelDeviceInfoProvider()
            {
                DeviceInfo = new DeviceInfo()
                {
                    Manufacturer = "Meltazo plc",
                    Model = "Model A",
                    Name = deviceName,
                    SerialNumber = "ABC1234"
                },
                CalibrationInfo = new CalibrationInfo(new DateTime(1999, 12, 1), "Meltazo", "Cert 1"),
            };
        }

        #endregion
        #region properties  

        public CalibrationInfo CalibrationInfo
        {
            get;
            set;
        }

        public DeviceInfo DeviceInfo
        {
            get;
            set;
        }

        /// <summary>
        /// Set on its own, separately from CalibrationInfo; nothing here keeps the two in step.
        /// </summary>
        public bool HasCalibrationDetails
        {
            get;
            set;
        }

        public VersionInfoDictionary VersionInfo
        {
            get;
            set;
        }

        #endregion
    }
}
