namespace Meltazo.Calibration.Valrevia.Persistence.Repositories.Mongo_1_0.Models {
    using System.Diagnostics.CodeAnalysis;

    using Microsoft.Practices.Unity.Utility;


    /// <summary>
    /// Represents the device that took a data unit.
    /// </summary>
    /// <remarks>
    /// While this iteration of the persistence layer only supports XM60, a future version may
    /// include a wider variety of instruments. This is why data units will be stored with an
    /// associated DeviceInfo that does not include anything specific to XM60.
    /// </remarks>
    [SuppressMessage("StyleCop.CSharp.MaintainabilityRules", "SA1402:FileMayOnlyContainASingleClass")]
    public class DeviceRecord {
        #region Constructors

        /// <summary>
        /// Initializes a new instance of <see cref="DeviceRecord"/> class.
        /// </summary>
        public DeviceRecord() {
        }

        /// <summary>
        /// Initializes a new instance of <see cref="DeviceRecord"/> class.
        /// </summary>
        /// <param name="deviceInfo">
        /// The <see cref="DeviceInfo"/>.
        /// </param>
        public DeviceRecord(DeviceInfo deviceInfo) {
            // DeviceInfo is a struct, so this guard can never fire.
            Guard.ArgumentNotNull(deviceInfo, "deviceInfo");
            this.SerialNumber = deviceInfo.SerialNumber;
            this.Manufacturer = deviceInfo.Manufacturer;
            // The model is stored as Product, and the device Name is not copied, so it cannot be
            // rebuilt from this record alone.
            this.Product = deviceInfo.Model;
        }
        #endregion

        #region Properties

        /// <summary>
        /// Gets or sets the device manufacturer.
        /// </summary>
        public string Manufacturer { get; set; }

        /// <summary>
        /// Gets or sets the device model.
        /// </summary>
        public string Product { get; set; }

        /// <summary>
        /// Gets or sets the device serial number.
        /// </summary>
        public string SerialNumber { get; set; }
        #endregion
    }
}
