namespace Meltazo.Calibration.Valrevia.Persistence.Repositories.Mongo_1_0.Models {
    using System;


    /// <summary>
    /// Represents device calibration data.
    /// </summary>
    [Serializable]
    public struct CalibrationInfo : IEquatable<CalibrationInfo> {
        #region Fields
        /// <summary>
        /// No field is checked, so any date and any null strings are accepted.
        /// </summary>
        private DateTime m_calibrationDate;
        private string m_certificateNumber;
        private string m_organization;
        #endregion

        #region Static Fields

        /// <summary>
        /// Represents the default, <i>null</i> value.
        /// </summary>
        public static readonly CalibrationInfo Null;
        #endregion
   
        #region Constructors

        /// <summary>
        /// Initializes a new instance of <see cref="CalibrationInfo" />.
        /// </summary>
        /// <param name="calibrationDate">
        /// Date of calibration.
        /// </param>
        /// <param name="organization">
        /// Organisation that carried out the calibration.
        /// </param>
        /// <param name="certificateNumber">
        /// Calibration certificate number.
        /// </param>
        public CalibrationInfo(DateTime calibrationDate, string organization, string certificateNumber) {
            m_calibrationDate = calibrationDate;
            m_organization = organization;
            m_certificateNumber = certificateNumber;
        }
        #endregion

        #region Properties

        /// <summary>
        /// Gets or sets the date of the calibration.
        /// </summary>
        public DateTime CalibrationDate {
            get {return m_calibrationDate;}
            set { m_calibrationDate = value; }
        }

        /// <summary>
        /// Gets or sets the calibration certificate number.
        /// </summary>
        public string CertificateNumber {
            get {return m_certificateNumber;}
            set { m_certificateNumber = value; }
        }

        /// <summary>
        /// Gets or sets the calibration organization.
        /// </summary>
        public string Organization {
            get {return m_organization;}
            set { m_organization = value; }
        }
        #endregion

        #region Overloaded Operators

        /// <summary>
        /// Determines whether the specified items are not equal.
        /// </summary>
        /// <param name="item1">
        /// The first item to compare
        /// </param>
        /// <param name="item2">
        /// The second item to compare.
        /// </param>
        /// <returns>
        /// <see langword="true" /> if the specified items are not equal; otherwise <see langword="false" />.
        /// </returns>
        public static bool operator !=(CalibrationInfo item1, CalibrationInfo item2) {
            return !(item1 == item2);
        }

        /// <summary>
        /// Determines whether the specified items are equal.
        /// </summary>
        /// <param name="item1">
        /// The first item to compare
        /// </param>
        /// <param name="item2">
        /// The second item to compare.
        /// </param>
        /// <returns>
        /// <see langword="true" /> if the specified items are equal; otherwise <see langword="false" />.
        /// </returns>
        public static bool operator ==(CalibrationInfo item1, CalibrationInfo item2) {
            return item1.Equals(item2);
        }
        #endregion

        #region IEquatable<CalibrationInfo> Members

        /// <summary>
        /// Indicates whether the current object is equal to another object of the same type.
        /// </summary>
        /// <param name="other">
        /// The other object.
        /// </param>
        /// <returns>
        /// <see langword="true" /> if the current item is equal to the other parameter; otherwise, <see langword="false" />.
        /// </returns>
        public bool Equals(CalibrationInfo other) {

            // Dates are compared with DateTime ==, which compares ticks only and ignores Kind.
            // Strings are compared ordinally.
            return this.m_calibrationDate == other.m_calibrationDate &&
                   this.m_certificateNumber == other.m_certificateNumber &&
                   this.m_organization == other.m_organization;
        }
        #endregion

        #region Overloaded Methods

        /// <summary>
        /// Determines whether the specified object is equal to the current object.
        /// </summary>
        /// <param name="obj">The object to compare with the current object. </param>
        /// <returns>
        /// <see langword="true" /> if the specified object is equal to the current object; otherwise, <see langword="false" />.
        /// </returns>
        public override bool Equals(Object obj) {
            return (obj is CalibrationInfo) && Equals((CalibrationInfo) obj);
        }

        /// <summary>
        /// Serves as the default hash function.
        /// </summary>
        /// <returns>
        /// A 32-bit signed integer hash code.
        /// </returns>
        public override int GetHashCode()
        {
            // The date hash is always included. Null strings are skipped so the Null value can be
            // hashed.
            int code = m_calibrationDate.GetHashCode();

            if (this.m_certificateNumber != null) {
                code ^= this.m_certificateNumber.GetHashCode();
            }

            if (this.m_organization != null) {
                code ^= this.m_organization.GetHashCode();
            }

            return code;
        }
        #endregion
   }
} 
