/*
 * Represents an axis target as a nominal position measurement plus the direction it is approached
 * from. Equality uses the approach direction and the numeric position only, and ordering uses the
 * numeric position only. As a result, targets are compared by their numbers regardless of unit.
 */
using Meltazo.Calibration.Valrevia.Model.Constants;
using Meltazo.Calibration.UnitService.Interface;
using System;

namespace Meltazo.Calibration.Valrevia.Model.Library
{
    public struct Target : IEquatable<Target>, IComparable<Target>, ICloneable
    {
        private readonly ApproachDirectionKind m_approach;
        private readonly Measurement m_nominalPosition;

        #region Constructors

        public Target( double value, IUnit unit, int resolution, ApproachDirectionKind approach ) {
            // The value is rounded here and the resolution is also passed on to the measurement.
            // For example, 0.125 with resolution 2 rounds away from zero to 0.13, and -0.125
            // rounds to -0.13. Math.Round accepts a resolution of 0 to 15 only and throws
            // otherwise.
            value = RoundToResolution( value, resolution );
            m_nominalPosition = new Measurement( value, unit, resolution );
            m_approach = approach;
        }
        public Target( double value, IUnit unit, ApproachDirectionKind approach ) {
            m_nominalPosition = new Measurement( value, unit );
            m_approach = approach;
        }
        public Target( Measurement axisPosition, ApproachDirectionKind approach ) {
            m_nominalPosition = axisPosition;
            m_approach = approach;
        }
        #endregion

        public ApproachDirectionKind ApproachDirection { get { return m_approach; } }

        public Measurement NominalPosition { get { return m_nominalPosition; } }

        public static bool operator !=( Target a, Target b ) {
            return !a.Equals( b );
        }
        public static bool operator ==( Target a, Target b ) {
            if ( (object)a == (object)b ) {
                return true;
            }
            // if either is null, they are not equal
            if ( (object)a == null || (object)b == null ) {
                return false;
            }
            return a.Equals( b );
        }

        public static double RoundToResolution( double value, int resolution ) {
            return Math.Round( value, resolution, MidpointRounding.AwayFromZero );
        }

        public static Measurement RoundToResolution( Measurement value, int resolution ) {
            // Keeps the quantity and unit and attaches the resolution; unlike the double overload,
            // this code does not round the quantity.
            return new Measurement( value.Quantity, value.Unit, resolution );
        }

        #region ICloneable
        public object Clone() {
            return MemberwiseClone();
        }
        #endregion

        #region IComparable<Target> Members
        public int CompareTo( Target other ) {
            // Only the quantity is compared, so direction and unit play no part: 5 mm and 5 inches
            // compare as equal.
            return NominalPosition.Quantity.CompareTo( other.NominalPosition.Quantity );
        }
        #endregion

        #region IEquatable<Target> Members
        public bool Equals( Target other ) {
            // The same position with different approach directions compares unequal. The unit is
            // not compared, only the numeric quantity.
            if ( this.ApproachDirection != other.ApproachDirection ) {
                return false;
            }
            return NominalPosition.Quantity.Equals( other.NominalPosition.Quantity );
        }
        #endregion

        public override bool Equals( object obj ) {
            if ( obj != null && obj is Target ) {
                return Equals( (Target)obj );
            }
            return base.Equals( obj );
        }

        public override int GetHashCode() {
            return m_nominalPosition.GetHashCode() ^ m_approach.GetHashCode();
        }
    }
}
