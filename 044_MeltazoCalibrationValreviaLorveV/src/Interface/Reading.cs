namespace Meltazo.Calibration.Valrevia.LorveVik.Interface
{
    using System;
    using System.Diagnostics.CodeAnalysis;
    using System.Text;

    #region Reading

    /// <summary>Class Reading.</summary>
    /// <typeparam name="T">Main value type.</typeparam>
    [Serializable]
    [SuppressMessage("StyleCop.CSharp.MaintainabilityRules", "SA1402:FileMayOnlyContainASingleClass")]
    public class Reading<T> : IReading<T>
    {
        /// <summary>Valid flag.</summary>
        private readonly Boolean m_valid;

        /// <summary>Data value.</summary>
        private readonly T m_value;

        /// <summary>Initializes a new instance of the <see cref="Reading{T}" /> class.</summary>
        /// <param name="value">The data value.</param>
        public Reading(T value)
            : this(value, false)
        {
            // Nothing more to do.
        }

        /// <summary>Initializes a new instance of the <see cref="Reading{T}" /> class.</summary>
        /// <param name="value">The data value.</param>
        /// <param name="valid">Valid flag.</param>
        public Reading(T value, Boolean valid)
        {
            this.m_valid = valid;
            this.m_value = value;
        }

        /// <summary>Gets a value indicating whether the reading is valid.</summary>
        /// <value><c>true</c> if this instance is valid; otherwise, <c>false</c>.</value>
        public bool Valid
        {
            get
            {
                // Validity goes through the virtual IsValid, so subclasses can decide it from
                // something other than the stored flag.
                return this.IsValid();
            }
        }

        /// <summary>Gets the value of the reading.</summary>
        /// <value>The value of the reading.</value>
        public T ValueOf
        {
            get
            {
                return this.m_value;
            }
        }

        /// <summary>Duplicates this instance.</summary>
        /// <returns>An <see cref="IReading{T}" />.</returns>
        public virtual IReading<T> Clone()
        {
            // The copy takes the raw stored flag, not Valid, so a subclass override of IsValid
            // does not affect it.
            return new Reading<T>(this.m_value, this.m_valid);
        }

        /// <summary>Determines whether the specified reading equals this instance.</summary>
        /// <param name="other">The other reading.</param>
        /// <returns>Equality check.</returns>
        public Boolean Equals(Reading<T> other)
        {
            if (ReferenceEquals(other, this))
            {
                return true;
            }

            // Readings of different runtime types never compare equal, even with the same value
            // and flag.
            if ((other == null) || (other.GetType() != this.GetType()))
            {
                return false;
            }

            if (this.m_valid != other.m_valid)
            {
                return false;
            }

            // For a reference type T, a null stored value throws here; for double, NaN equals NaN
            // through Equals.
            return this.m_value.Equals(other.m_value);
        }

        /// <summary>Determines whether the specified object equals this instance.</summary>
        /// <param name="obj">The object.</param>
        /// <returns>Equality check.</returns>
        public override Boolean Equals(Object obj)
        {
            return this.Equals(obj as Reading<T>);
        }

        /// <summary>Gets the hash code.</summary>
        /// <returns>The hash code.</returns>
        public override int GetHashCode()
        {
            // XOR of the flag and value hashes, so readings equal under Equals get the same hash.
            return this.m_valid.GetHashCode() ^ this.m_value.GetHashCode();
        }

        /// <summary>To the string.</summary>
        /// <returns>The string containing the value and valid flag.</returns>
        public override String ToString()
        {
            StringBuilder sb = new StringBuilder();

            // Output has the form "value (True)", using the current culture's number format.
            sb.Append(this.ValueOf.ToString());
            sb.Append(" (" + this.Valid.ToString() + ")");

            return sb.ToString();
        }

        /// <summary>Determines whether this instance is valid.</summary>
        /// <returns><c>true</c> if this instance is valid; otherwise, <c>false</c>.</returns>
        protected virtual Boolean IsValid()
        {
            return this.m_valid;
        }
    }
    #endregion

    #region Reading

    /// <summary>Class Reading.</summary>
    /// <seealso cref="Reading{Double}" />
    [Serializable]
    [SuppressMessage("StyleCop.CSharp.MaintainabilityRules", "SA1402:FileMayOnlyContainASingleClass")]
    public class Reading : Reading<Double>, IReading
    {
        /// <summary>Initializes a new instance of the <see cref="Reading" /> class.</summary>
        /// <param name="value">
        /// The data value.
        /// </param>
        public Reading(Double value)
            : this(value, false)
        {
            // Nothing more to do.
        }

        /// <summary>Initializes a new instance of the <see cref="Reading" /> class.</summary>
        /// <param name="value">
        /// The data value.
        /// </param>
        /// <param name="valid">
        /// Valid flag.
        /// </param>
        public Reading(Double value, bool valid)
            : base(value, valid)
        {
            // Nothing more to do.
        }

        /// <summary>Duplicates this instance.</summary>
        /// <returns>An <see cref="IReading" />.</returns>
        public virtual IReading Clone()
        {
            // The copy takes Valid, which goes through IsValid, so a subclass's computed validity
            // becomes the stored flag.
            return new Reading(this.ValueOf, this.Valid);
        }
    }
    #endregion
}
