namespace Meltazo.Calibration.Valrevia.Persistence.Repositories.Mongo_1_0.Models {
    using System;
    using System.Diagnostics.CodeAnalysis;

    using Microsoft.Practices.Unity.Utility;


    /// <summary>
    /// Represents a calibration record.
    /// </summary>
    [SuppressMessage("StyleCop.CSharp.MaintainabilityRules", "SA1402:FileMayOnlyContainASingleClass")]
    public class CalibrationRecord {
        #region Constructors

        /// <summary>
        /// Initializes a new instance of <see cref="CalibrationRecord"/> class.
        /// </summary>
        public CalibrationRecord() {
        }

        /// <summary>
        /// Initializes a new instance of <see cref="CalibrationRecord"/> class.
        /// </summary>
        /// <param name="info">
        /// The <see cref="CalibrationInfo"/>.
        /// </param>
        public CalibrationRecord(CalibrationInfo info) {
            // CalibrationInfo is a struct, so this guard can never fire. A default CalibrationInfo
            // is copied with a MinValue date and null strings.
            Guard.ArgumentNotNull(info, "info");
            this.CertificateNumber = info.CertificateNumber;
            this.CalibrationDate = info.CalibrationDate;
            // The names change on copy: Organization becomes CalibrationOrg.
            this.CalibrationOrg = info.Organization;
        }
        #endregion

        #region Properties

        /// <summary>
        /// Gets or sets the date of the calibration.
        /// </summary>
        public DateTime CalibrationDate { get; set; }

        /// <summary>
        /// Gets or sets the calibration organisation.
        /// </summary>
        public string CalibrationOrg { get; set; }

        /// <summary>
        /// Gets or sets the certificate number.
        /// </summary>
        public string CertificateNumber { get; set; }
        #endregion
   }
}
