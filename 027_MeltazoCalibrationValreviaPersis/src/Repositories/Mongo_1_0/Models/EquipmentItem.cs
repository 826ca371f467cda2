namespace Meltazo.Calibration.Valrevia.Persistence.Repositories.Mongo_1_0.Models {
    using System.Diagnostics.CodeAnalysis;

    using Microsoft.Practices.Unity.Utility;


    /// <summary>
    /// Represents an equipment item.
    /// </summary>
    public class EquipmentItem {
        #region Properties
        /// <summary>
        /// Gets or sets the calibration information.
        /// </summary>
        public CalibrationRecord CalibrationInfo { get; set; }

        /// <summary>
        /// Gets or sets the device information.
        /// </summary>
        public DeviceRecord DeviceInfo { get; set; }
        #endregion
   }
}
