using System;

namespace Meltazo.Calibration.XLLaserSystem.Compensation
{
    /// <summary>
    /// Represents a Meltazo XC-80 Environmental Compensator elapsed time record.
    /// </summary>
    public struct ElapsedTimeRecord : System.IEquatable<ElapsedTimeRecord>
    {
        #region Constructors

        /// <summary>
        /// Creates a new instance of the <see cref="ElapsedTimeRecord"/> structure with the specified elapsed time and event count values.
        /// </summary>
        /// <param name="elapsedTime">The elapsed time represented by the <see cref="ElapsedTimeRecord"/>.</param>
        /// <param name="eventCount">The number of turn-on events represented by the <see cref="ElapsedTimeRecord"/>.</param>
        public ElapsedTimeRecord (TimeSpan elapsedTime, int eventCount)
        {
            // The struct has no other state, so a default instance (new ElapsedTimeRecord()) holds
            // TimeSpan.Zero and a count of 0, which is what the protocol handler returns once it
            // has been disposed.
            m_elapsedTime = elapsedTime;
            m_eventCount = eventCount;
        }

        #endregion

        #region Public Properties
        
        /// <summary>
        /// Gets the elapsed time represented by the <see cref="ElapsedTimeRecord"/> structure.
        /// </summary>
        public TimeSpan ElapsedTime
        {
            get
            {
                return m_elapsedTime;
            }
        }
        
        /// <summary>
        /// Gets the number of turn-on events represented by the <see cref="ElapsedTimeRecord"/> structure.
        /// </summary>
        public int EventCount
        {
            get
            {
                return m_eventCount;
            }
        }

        #endregion
        
        #region Overloaded Methods

        /// <summary>
        /// Calculates a hash code for the <see cref="ElapsedTimeRecord"/> structure.
        /// </summary>
        /// <returns>The 32-bit hash code.</returns>
        public override int GetHashCode ()
        {
            // Built from the same two fields that Equals compares, so equal records always give
            // equal hash codes. Different records can still collide under the XOR.
            return m_elapsedTime.GetHashCode() ^ m_eventCount;
        }

        /// <summary>
        /// Determines whether the specified object is equal to the current instance.
        /// </summary>
        /// <param name="obj">The object to compare with the current instance.</param>
        /// <returns><c>true</c> if <c>obj</c> is an <see cref="ElapsedTimeRecord"/> structure that is equal to the current instance; otherwise, <c>false</c>.</returns>
        public override bool Equals (Object obj)
        {
            // A null or any other boxed type gives false here rather than an exception from the
            // cast below.
            if ((obj is ElapsedTimeRecord) == false)
            {
                return false;
            }

            return Equals((ElapsedTimeRecord) obj);
        }

        #endregion
        
        #region IEquatable<ElapsedTimeRecord> Members
        
        /// <summary>
        /// Determines whether the specified <see cref="ElapsedTimeRecord"/> structure is equal to the current instance.
        /// </summary>
        /// <param name="other">The <see cref="ElapsedTimeRecord"/> structure to compare with the current instance.</param>
        /// <returns><c>true</c> if <c>other</c> is an <see cref="ElapsedTimeRecord"/> structure that is equal to the current instance; otherwise, <c>false</c>.</returns>
        public bool Equals (ElapsedTimeRecord other)
        {
            // Two records are equal only if both the elapsed time and the turn-on count match.
            if (m_elapsedTime != other.m_elapsedTime)
            {
                return false;
            }

            return (m_eventCount == other.m_eventCount);
        }

        /// <summary>
        /// Determines whether the first specified <see cref="ElapsedTimeRecord"/> structure is equal to the second <see cref="ElapsedTimeRecord"/> structure.
        /// </summary>
        /// <param name="record1">The first <see cref="ElapsedTimeRecord"/> structure to compare.</param>
        /// <param name="record2">The second <see cref="ElapsedTimeRecord"/> structure to compare.</param>
        /// <returns><c>true</c> if the first <see cref="ElapsedTimeRecord"/> structure is equal to the second <see cref="ElapsedTimeRecord"/> structure; otherwise, <c>false</c>.</returns>
        public static bool operator == (ElapsedTimeRecord record1, ElapsedTimeRecord record2)
        {
            // Both operators go through Equals, so ==, != and Equals can never disagree.
            return record1.Equals(record2);
        }

        /// <summary>
        /// Determines whether the first specified <see cref="ElapsedTimeRecord"/> structure is not equal to the second <see cref="ElapsedTimeRecord"/> structure.
        /// </summary>
        /// <param name="record1">The first <see cref="ElapsedTimeRecord"/> structure to compare.</param>
        /// <param name="record2">The second <see cref="ElapsedTimeRecord"/> structure to compare.</param>
        /// <returns><c>true</c> if the first <see cref="ElapsedTimeRecord"/> structure is not equal to the second <see cref="ElapsedTimeRecord"/> structure; otherwise, <c>false</c>.</returns>
        public static bool operator != (ElapsedTimeRecord record1, ElapsedTimeRecord record2)
        {
            return (record1.Equals(record2) == false);
        }

        #endregion
        
        #region Private Declarations
        
        /// <summary>
        /// These are assigned only in the constructor, so a record does not change after it is
        /// created.
        /// </summary>
        private TimeSpan m_elapsedTime;
        private int      m_eventCount;
        
        #endregion
    }
}
