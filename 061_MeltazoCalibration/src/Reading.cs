/*
 * Pairs a value with a validity flag and never changes after construction. Valid goes through the
 * overridable IsValid so subclasses can compute validity, while Equals, GetHashCode and Clone use
 * the stored flag directly.
 */
using System;
using System.Text;

namespace Meltazo.Calibration
{
    [Serializable]
    public class Reading<T> : IReading<T>
    {
        private readonly bool m_valid;
        private readonly T m_value;

        /// <summary>
        /// A reading built from a value alone is invalid.
        /// </summary>
        public Reading(T value)
            : this(value, false)
        {
        }

        public Reading(T value, bool valid)
        {
            m_valid = valid;
            m_value = value;
        }

        public virtual IReading<T> Clone()
        {
            return new Reading<T>(m_value, m_valid);
        }

        public bool Valid
        {
            get
            {
                return IsValid();
            }
        }

        public T ValueOf
        {
            get
            {
                return m_value;
            }
        }

        protected virtual bool IsValid()
        {
            return m_valid;
        }

        public bool Equals(Reading<T> other)
        {
            if (ReferenceEquals(other, this))
            {
                return true;
            }

            // Readings of different runtime types never compare equal, so a Reading and a
            // Reading<double> with the same value and flag differ.
            if (other == null || other.GetType() != this.GetType())
            {
                return false;
            }

            if (m_valid != other.m_valid)
            {
                return false;
            }

            // Comparing double here, which is reasonable for equality
            // comparison if we are testing the serializer, however, be
            // careful if we ever use the equality check in the runtime.
            
            T value = m_value;
            // Uses T's own Equals; for double this treats NaN as equal to NaN, even though NaN ==
            // NaN is false.
            return value.Equals(other.m_value);
        }

        public override bool Equals(object obj)
        {
            return Equals(obj as Reading<T>);
        }

        public override string ToString()
        {
            var builder = new StringBuilder();
            builder.Append(ValueOf.ToString());
            // Prints the value and then Valid in parentheses, for example "3.5 (True)".
            builder.Append(" (" + Valid.ToString() + ")");
            return builder.ToString();
        }

        public override int GetHashCode()
        {
            return m_valid.GetHashCode() ^ m_value.GetHashCode();
        }
    }
}
