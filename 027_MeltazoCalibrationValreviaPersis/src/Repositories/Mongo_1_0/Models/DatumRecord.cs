namespace Meltazo.Calibration.Valrevia.Persistence.Repositories.Mongo_1_0.Models {
    using System;
    using System.Data.SqlTypes;
    using System.Diagnostics.CodeAnalysis;
    
    using Microsoft.Practices.Unity.Utility;


    /// <summary>
    /// Represents a data point sampled during datum masking.
    /// </summary>
    public class DatumRecord {
        #region Static Properties
        /// <summary>
        /// Gets an empty <see cref="DatumRecord"/>.
        /// </summary>
        public static DatumRecord Empty {
            get {
                // SqlDateTime.MinValue is used instead of DateTime.MinValue, so the sentinel date
                // stays within the SQL datetime range. A new instance is returned on every access.
                return new DatumRecord {
                    Timestamp = SqlDateTime.MinValue.Value,
                    LaserSignal = 0.0,
                    LinearOffsetValue = 0.0
                };
            }
        }
        #endregion

        #region Public Properties
        /// <summary>
        /// Gets or sets the timestamp for the data point.
        /// </summary>
        public DateTime Timestamp { get; set; }

        /// <summary>
        /// Gets or sets the linear offset value.
        /// </summary>
        public double LinearOffsetValue { get; set; }

        /// <summary>
        /// Gets or sets the laser signal.
        /// </summary>
        public double LaserSignal { get; set; }
        #endregion

        #region Methods

        /// <summary>
        /// Determines whether the specified <see cref="DatumRecord"/> represents
        /// the <see cref="Empty"/> value for <see cref="DatumRecord"/>.
        /// </summary>
        /// <param name="record">
        /// The <see cref="DatumRecord"/> to check.
        /// </param>
        /// <returns>
        /// <see langword="true"/> if <paramref name="record"/> is the 
        /// <see cref="Empty"/> value; otherwise <see langword="false"/>.
        /// </returns>
        [SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods", MessageId = "0")]
        public static bool IsEmpty(DatumRecord record) {
            Guard.ArgumentNotNull(record, "record");
            // The test is by value, so any record with that timestamp and both readings at 0.0
            // counts as empty, not only instances from Empty.
            return record.Equals(DatumRecord.Empty);
        }

        #endregion

        #region Overloaded Methods

        /// <summary>
        /// Determines whether the specified <see cref="Object"/> is equal to the current
        /// <see cref="DatumRecord"/>.
        /// </summary>
        /// <param name="obj">
        /// The to the compare with the current <see cref="DatumRecord"/>.
        /// </param>
        /// <returns>
        /// <see langword="true"/> if the specifed object is equal to the 
        /// current <see cref="DatumRecord"/>; otherwise <see langword="false"/>.
        /// </returns>
        public override bool Equals(object obj) {
            // The exact type must match, so a subclass instance never equals a base DatumRecord.
            if ((obj == null) || (this.GetType() != obj.GetType())) {
                return false;
            }

            DatumRecord other = obj as DatumRecord;
            // The non-short-circuit & evaluates all three comparisons. A NaN value makes the
            // record unequal even to itself.
            return other.Timestamp.CompareTo(this.Timestamp) == 0 &
                   other.LaserSignal == this.LaserSignal &
                   other.LinearOffsetValue == this.LinearOffsetValue;
        }

        /// <summary>
        /// Returns a hash code for the current <see cref="DatumRecord"/>.
        /// </summary>
        /// <returns>
        /// A 32-bit signed integer that is the hash code for the
        /// current <see cref="DatumRecord"/>.
        /// </returns>
        public override int GetHashCode() {
            return this.LaserSignal.GetHashCode() ^ this.LinearOffsetValue.GetHashCode() ^ this.Timestamp.GetHashCode();
        }

        #endregion
    }
}
