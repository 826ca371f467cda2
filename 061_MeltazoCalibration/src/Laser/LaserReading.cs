using System;
using System.Diagnostics.CodeAnalysis;
using Meltazo.Calibration.Utility;

namespace Meltazo.Calibration.Laser
{
    /// <summary>
    /// A thread safe Laser reading.
    /// </summary>
    /// <remarks>
    /// Thread safety is only guaranteed if a type parameter is used that is also thread safe. Eg. double, int, float.
    /// The Laser reading fields are read only and can only be set in the constructor. It is recommended to only use
    /// immutable types as the type parameter (see how null string and classes with SetValue methods are not thread
    /// safe here:
    /// <see href="http://blogs.msdn.com/b/csharpfaq/archive/2004/03/17/how-many-of-threads-share-string-empty.aspx"/>).
    /// <c>Clone</c> is recommended if a mutable type parameter is needed, wrapping the return value into an immutable
    /// <c>ReadOnlyCollection</c> or other similar constructs is also an option.
    /// </remarks>
    /// <threadsafety instance="true"/>
    [Serializable]
    public class LaserReading<T> : Reading<T>
    {
        /// <summary>
        /// The Laser status associated with the Laser reading.
        /// </summary>
        private LaserErrorStatus m_status;

        /// <summary>
        /// The signal strength during measurement.
        /// </summary>
        private int m_signalStrength;

        /// <summary>
        /// The velocity measured by the Laser calibrator device during measurement.
        /// </summary>
        private T m_velocity;

        /// <summary>
        /// The acceleration measured by the Laser calibrator device during measurement.
        /// </summary>
        private T m_acceleration;

        /// <param name="displacement">The displacement of the reading.</param>
        /// <param name="velocity">The velocity of the reading.</param>
        /// <param name="acceleration">The acceleration of the reading.</param>
        /// <param name="status">The status of the reading.</param>
        /// <param name="signalStrength">The signal strength when taking the reading.</param>
        public LaserReading(T displacement, T velocity, T acceleration, LaserErrorStatus status, int signalStrength) : base(displacement, !LaserReading.IsNotReady(status))
        {
            // Only the NotReady bits decide validity. Error or ResetPending alone still gives a
            // valid reading.
            m_velocity = velocity;
            m_acceleration = acceleration;
            m_signalStrength = signalStrength;
            m_status = status;
        }

        /// <summary>
        /// Clone <see langword="this" /> instance of <see cref="LaserReading{T}"/> and return the new, deep copied, instance.
        /// </summary>
        /// <returns>
        /// The cloned instance <see cref="LaserReading{T}"/>.
        /// </returns>
        public override IReading<T> Clone()
        {
            // Passes the current Status, which may have been changed after construction; validity
            // is recomputed from it.
            return new LaserReading<T>(ValueOf, m_velocity, m_acceleration, m_status, m_signalStrength);
        }

        /// <summary>
        /// Gets or sets the status of the Laser reading.
        /// </summary>
        public LaserErrorStatus Status
        {
            get
            {
                return m_status;
            }

            // Valid follows the status set here (see IsValid); these setters contradict the
            // thread-safety note.
            set
            {
                m_status = value;
            }
        }

        /// <summary>
        /// Returns a value indicating whether the reading is valid: the current status has no NotReady bit.
        /// </summary>
        /// <returns><see langword="true"/> if the reading is valid; otherwise <see langword="false"/>.</returns>
        protected override bool IsValid()
        {
            return !LaserReading.IsNotReady(m_status);
        }

        /// <summary>
        /// Gets or sets the signal strength when the laser is taking measurements.
        /// </summary>
        public int SignalStrength
        {
            get
            {
                return m_signalStrength;
            }

            set
            {
                m_signalStrength = value;
            }
        }

        /// <summary>
        /// Gets or sets the velocity measured by the laser calibrator device.
        /// </summary>
        /// <remarks>
        /// Guaranteed not to be null for XM-60 laser, but if derived types do not support this functionality they may
        /// return null.
        /// </remarks>
        public T Velocity
        {
            get
            {
                return m_velocity;
            }

            set
            {
                m_velocity = value;
            }
        }

        /// <summary>
        /// Gets or sets the acceleration measured by the laser.
        /// </summary>
        /// <remarks>
        /// Guaranteed not to be null for XM-60 laser, but if derived types do not support this functionality they 
        /// may return null.
        /// </remarks>
        public T Acceleration
        {
            get
            {
                return m_acceleration;
            }

            set
            {
                m_acceleration = value;
            }
        }

        /// <summary>
        /// Return an indication of whether two reading types are equivalent.
        /// </summary>
        /// <param name="other">An instance of <see cref="LaserReading{T}"/>.</param>
        /// <returns>
        /// An boolean indicator of equality. <see langword="true"/> if <paramref name="other"/> is equivalent to this object. <see langword="false"/> otherwise.
        /// </returns>
        public bool Equals(LaserReading<T> other)
        {
            if (!base.Equals(other))
            {
                return false;
            }

            // If T is a reference type and m_velocity or m_acceleration is null, this throws; the
            // same applies in GetHashCode.
            return m_status == other.m_status && m_signalStrength == other.m_signalStrength && m_velocity.Equals(other.m_velocity) && m_acceleration.Equals(other.m_acceleration);
        }

        /// <summary>
        /// Determines whether the specified <see cref="T:System.Object"/> is equal to the current <see cref="T:System.Object"/>.
        /// </summary>
        /// <returns>
        /// true if the specified <see cref="T:System.Object"/> is equal to the current <see cref="T:System.Object"/>; otherwise, false.
        /// </returns>
        /// <param name="obj">
        /// The <see cref="T:System.Object"/> to compare with the current <see cref="T:System.Object"/>.
        /// </param>
        public override bool Equals(object obj)
        {
            return Equals(obj as LaserReading<T>);
        }

        /// <summary>
        /// Provides hashing algorithms for generic collections.
        /// </summary>
        /// <returns>A hashcode.</returns>
        public override int GetHashCode()
        {
            // With XOR, equal velocity and acceleration cancel out, so such readings get more hash
            // collisions.
            return base.GetHashCode() ^ m_status.GetHashCode() ^ m_signalStrength.GetHashCode() ^ m_velocity.GetHashCode() ^ m_acceleration.GetHashCode();
        }
    }

    /// <summary>
    /// A thread safe double reading of a Laser output.
    /// </summary>
    /// <threadsafety instance="true"/>
    [Serializable]
    public class LaserReading : LaserReading<Double>, IReading, IReading<double>
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="LaserReading"/> class.
        /// </summary>
        /// <remarks>
        /// <see cref="LaserReading{T}.Velocity"/> and <see cref="LaserReading{T}.Acceleration"/> will be set to <see cref="double.NaN"/>.
        /// </remarks>
        /// <seealso cref="Double.NaN"/>
        public LaserReading() : this(double.NaN, double.NaN, double.NaN, LaserErrorStatus.NotAvailable, 0)
        {
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="LaserReading"/> class.
        /// </summary>
        /// <param name="value">The displacement the reading represents.</param>
        /// <param name="status">Reading status.</param>
        /// <param name="signalStrength">Signal strength.</param>
        /// <remarks><see cref="LaserReading{T}.Velocity"/> and <see cref="LaserReading{T}.Acceleration"/> will be set to <see cref="double.NaN"/>.</remarks>
        public LaserReading(double value, LaserErrorStatus status, int signalStrength) : this(value, double.NaN, double.NaN, status, signalStrength)
        {
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="LaserReading"/> class.
        /// </summary>
        /// <param name="displacement">The displacement the reading represents.</param>
        /// <param name="velocity">The velocity the reading represents.</param>
        /// <param name="acceleration">The acceleration the reading represents.</param>
        /// <param name="status">Reading status.</param>
        /// <param name="signalStrength">Signal strength.</param>
        public LaserReading(double displacement, double velocity, double acceleration, LaserErrorStatus status, int signalStrength) : base(displacement, velocity, acceleration, status, signalStrength)
        {
        }

        /// <summary>
        /// Returns whether the status indicates an error reading.
        /// </summary>
        /// <param name="status">The status of sensor.</param>
        /// <returns>That <see langword="true"/> iff the sensor's status indicates an error reading, <see langword="false"/> otherwise.</returns>
        public static bool IsStatusErrored(LaserErrorStatus status)
        {
            // True if any bit of the Error mask is set.
            return (status & LaserErrorStatus.Error) != 0;
        }

        /// <summary>
        /// Returns whether the status indicates the reset is pending.
        /// </summary>
        /// <param name="status">The status of sensor.</param>
        /// <returns>That <see langword="true"/> if the status indicates a reset is pending.</returns>
        public static bool IsResetPending(LaserErrorStatus status)
        {
            // Requires every bit of the ResetPending mask, unlike the any-bit tests in the other
            // two helpers.
            return (status & LaserErrorStatus.ResetPending) == LaserErrorStatus.ResetPending;
        }

        /// <summary>
        /// Returns whether the status indicates readings are not available.
        /// </summary>
        /// <param name="status">The status of sensor.</param>
        /// <returns>That <see langword="true"/> if the status indicates readings are not available.</returns>
        public static bool IsNotReady(LaserErrorStatus status)
        {
            // Any NotReady bit makes the reading invalid; the LaserReading constructor and
            // LaserSensorReading.IsValid rely on this test.
            return (status & LaserErrorStatus.NotReady) != 0;
        }

        /// <summary>
        /// Clone <see langword="this" /> instance of <see cref="LaserReading"/> and return the new, deep copied, instance.
        /// </summary>
        /// <returns>
        /// The cloned instance <see cref="LaserReading"/>.
        /// </returns>
        public virtual IReading Clone()
        {
            // Rebuilds from the current properties, so any setter changes are carried into the
            // clone.
            return new LaserReading(ValueOf, Velocity, Acceleration, Status, SignalStrength);
        }
    }
}
