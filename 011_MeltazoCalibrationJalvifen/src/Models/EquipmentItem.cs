using System.Diagnostics.CodeAnalysis;

namespace Meltazo.Calibration.Jalvifen.Models
{
    /// <summary>
    /// A record of details about a calibration record. 
    /// </summary>
    public class CalibrationRecord
    {
        /// <summary>
        /// Creates an instance of CalibrationRecord.
        /// </summary>
        /// <remarks>Parameterless constructor required for Unity.</remarks>
        public CalibrationRecord()
        {
        }
        /// <summary>
        /// Creates an instance of CalibrationRecord.
        /// </summary>
        /// <param name="info">The calibration information to copy from</param>
        public CalibrationRecord(CalibrationInfo info)
        {
            // Maps Organization onto CalibrationOrg; the names differ between the two types.
            Guard.ArgumentNotNull(info, "info");
            CertificateNumber = info.CertificateNumber;
            CalibrationDate = info.CalibrationDate;
            CalibrationOrg = info.Organization;
        }

        /// <summary>
        /// The certificate number of the test.
        /// </summary>
        public string CertificateNumber { get; set; }

        /// <summary>
        /// The calibration date of the equipment.
        /// </summary>
        public System.DateTime CalibrationDate { get; set; }

        /// <summary>
        /// The name of the organization performing the calibration.
        /// </summary>
        public string CalibrationOrg { get; set; }
    }

    /// <summary>
    /// Useful aggregation of devices.
    /// </summary>
    public class DeviceRecord
    {
        /// <summary>
        /// Creates a new instance of the DeviceRecord class.
        /// </summary>
        /// <remarks>Parameterless constructor required for Unity.</remarks>
        public DeviceRecord()
        {
        }

        /// <summary>
        /// Creates a new instance of the DeviceRecord class.
        /// </summary>
        /// <param name="deviceInfo">The device information to copy from</param>
        public DeviceRecord(DeviceInfo deviceInfo)
        {
            // Model is stored as Product; the names differ between the two types.
            Guard.ArgumentNotNull(deviceInfo, "deviceInfo");
            SerialNumber = deviceInfo.SerialNumber;
            Manufacturer = deviceInfo.Manufacturer;
            Product = deviceInfo.Model;
        }

        /// <summary>
        /// The serial number of the device.
        /// </summary>
        public string SerialNumber { get; set; }
        /// <summary>
        /// The manufacturer of the device.
        /// </summary>
        public string Manufacturer { get; set; }
        /// <summary>
        /// The product name of the device.
        /// </summary>
        public string Product { get; set; }
    }
    /// <summary>
    /// Records a piece of equipment with calibration information.
    /// </summary>
    public class EquipmentItem
    {
        /// <summary>
        /// Gets or sets the device record of this equipment item
        /// </summary>
        public DeviceRecord DeviceInfo { get; set; }

        /// <summary>
        /// Gets or sets the calibration record of this equipment item.
        /// </summary>
        public CalibrationRecord CalibrationInfo { get; set; }
    }
}
