namespace Meltazo.Calibration.Valrevia.LorveVik.Models
{
    using System;
    using System.Diagnostics.CodeAnalysis;
    using Microsoft.Practices.Unity.Utility;
    using Meltazo.Calibration.Valrevia.Infrastructure.Library;

    #region CalibrationRecord

    /// <summary>Class CalibrationRecord.</summary>
    /// <seealso cref="Meltazo.Calibration.Valrevia.LorveVik.Models.Identifiable" />
    [SuppressMessage("StyleCop.CSharp.MaintainabilityRules", "SA1402:FileMayOnlyContainASingleClass")]
    public class CalibrationRecord : Identifiable
    {
        /// <summary>Initializes a new instance of the <see cref="CalibrationRecord" /> class.</summary>
        public CalibrationRecord()
        {
        }

        /// <summary>Initializes a new instance of the <see cref="CalibrationRecord" /> class.</summary>
        /// <param name="info">The information.</param>
        public CalibrationRecord(CalibrationInfo info)
        {
            // Throws ArgumentNullException on a null info; the organization field maps onto
            // CalibrationOrg.
            Guard.ArgumentNotNull(info, "info");
            // The identity is not copied from the source, so each record built this way is a
            // separate entity.
            this.CertificateNumber = info.CertificateNumber;
            this.CalibrationDate = info.CalibrationDate;
            this.CalibrationOrg = info.Organization;
        }

        /// <summary>Gets or sets the calibration date.</summary>
        /// <value>The calibration date.</value>
        public DateTime CalibrationDate { get; set; }

        /// <summary>Gets or sets the calibration org.</summary>
        /// <value>The calibration org.</value>
        public String CalibrationOrg { get; set; }

        /// <summary>Gets or sets the certificate number.</summary>
        /// <value>The certificate number.</value>
        public String CertificateNumber { get; set; }
    }
    #endregion

    #region DeviceRecord

    /// <summary>DeviceRecord.</summary>
    /// <seealso cref="Meltazo.Calibration.Valrevia.LorveVik.Models.Identifiable" />
    [SuppressMessage("StyleCop.CSharp.MaintainabilityRules", "SA1402:FileMayOnlyContainASingleClass")]
    public class DeviceRecord : Identifiable
    {
        /// <summary>Initializes a new instance of the <see cref="DeviceRecord" /> class.</summary>
        public DeviceRecord()
        {
        }

        /// <summary>Initializes a new instance of the <see cref="DeviceRecord" /> class.</summary>
        /// <param name="deviceInfo">The device information.</param>
        public DeviceRecord(DeviceInfo deviceInfo)
        {
            // Throws ArgumentNullException on a null device info before any field is copied.
            Guard.ArgumentNotNull(deviceInfo, "deviceInfo");
            this.SerialNumber = deviceInfo.SerialNumber;
            this.Manufacturer = deviceInfo.Manufacturer;
            // The source Model value is stored as Product; renaming either side breaks this
            // mapping.
            this.Product = deviceInfo.Model;
        }

        /// <summary>Gets or sets the manufacturer.</summary>
        /// <value>The manufacturer.</value>
        public String Manufacturer { get; set; }

        /// <summary>Gets or sets the product.</summary>
        /// <value>The product.</value>
        public String Product { get; set; }

        /// <summary>Gets or sets the serial number.</summary>
        /// <value>The serial number.</value>
        public String SerialNumber { get; set; }
    }
    #endregion

    #region EquipmentItem

    /// <summary>Class EquipmentItem.</summary>
    /// <seealso cref="Meltazo.Calibration.Valrevia.LorveVik.Models.Identifiable" />
    public class EquipmentItem : Identifiable
    {
        /// <summary>Initializes a new instance of the <see cref="EquipmentItem" /> class.</summary>
        public EquipmentItem()
        {
        }

        /// <summary>Gets or sets the calibration information.</summary>
        /// <value>The calibration information.</value>
        public CalibrationRecord CalibrationInfo { get; set; }

        /// <summary>Gets or sets the device information.</summary>
        /// <value>The device information.</value>
        public DeviceRecord DeviceInfo { get; set; }
    }
    #endregion
}
