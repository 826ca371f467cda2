/*
 * Describes an orientation as three vectors X, Y and Z, with six preset records for the positive
 * and negative axes. TestVector and OrthogonalVector1 reduce Z and X to whichever unit axis
 * dominates them. OrthogonalVector2 is the component-wise absolute value of their cross product,
 * so all three derived vectors are unsigned axis directions. CreateTranspose treats X, Y and Z as
 * matrix rows, and equality compares the three vectors exactly.
 */
using System.Windows.Media.Media3D;
using System;
using System.Diagnostics.CodeAnalysis;

namespace Meltazo.Calibration.Jalvifen.Models.XM60
{
    public struct OrientationRecord : IEquatable<OrientationRecord>
    {
        /// <summary>
        /// In every preset, each of X, Y and Z is a signed unit axis vector, and
        /// DefaultZOrientation is the identity.
        /// </summary>
        public static readonly OrientationRecord DefaultXOrientation = new OrientationRecord
        {
            X = new Vector3D(0, 0, 1),
            Y = new Vector3D(-1, 0, 0),
            Z = new Vector3D(0, -1, 0),
        };

        public static readonly OrientationRecord DefaultYOrientation = new OrientationRecord
        {
            X = new Vector3D(1, 0, 0),
            Y = new Vector3D(0, 0, 1),
            Z = new Vector3D(0, -1, 0)
        };

        public static readonly OrientationRecord DefaultZOrientation = new OrientationRecord
        {
            X = new Vector3D(1, 0, 0),
            Y = new Vector3D(0, 1, 0),
            Z = new Vector3D(0, 0, 1)
        };

        public static readonly OrientationRecord DefaultNegativeXOrientation = new OrientationRecord
        {
            X = new Vector3D(0, 0, -1),
            Y = new Vector3D(1, 0, 0),
            Z = new Vector3D(0, -1, 0)
        };

        public static readonly OrientationRecord DefaultNegativeYOrientation = new OrientationRecord
        {
            X = new Vector3D(1, 0, 0),
            Y = new Vector3D(0, 0, -1),
            Z = new Vector3D(0, 1, 0),
        };

        public static readonly OrientationRecord DefaultNegativeZOrientation = new OrientationRecord
        {
            X = new Vector3D(-1, 0, 0),
            Y = new Vector3D(0, 1, 0),
            Z = new Vector3D(0, 0, -1),
        };

        public Vector3D X { get; set; }
        
        public Vector3D Y { get; set; }
        
        [SuppressMessage("Microsoft.Naming", "CA1704:IdentifiersShouldBeSpelledCorrectly", MessageId = "Z")]
        public Vector3D Z { get; set; }

        public Vector3D TestVector
        {
            get
            {
                // The sign is dropped: for DefaultXOrientation, a Z of (0, -1, 0) gives (0, 1, 0).
                return ExtractNominalVector(Z);
            }
        }
        public Vector3D OrthogonalVector1
        {
            get
            {
                return ExtractNominalVector(X);
            }
        }
        public Vector3D OrthogonalVector2
        {
            get
            {
                // With DefaultZOrientation, (0,0,1) cross (1,0,0) is (0,1,0), and absolute values
                // remove any sign from operand order. If both derived vectors are the same axis,
                // the result is (0,0,0).
                var vector = Vector3D.CrossProduct(TestVector, OrthogonalVector1);
                return new Vector3D(Math.Abs(vector.X), Math.Abs(vector.Y), Math.Abs(vector.Z));
            }
        }

        private static Vector3D ExtractNominalVector(Vector3D vector)
        {
            double absX = Math.Abs(vector.X);
            double absY = Math.Abs(vector.Y);
            double absZ = Math.Abs(vector.Z);

            // The comparisons are strict, so ties go to the later axis. Equal X and Y magnitudes
            // take the Y/Z branch, and Z wins whenever it ties the largest, so a zero vector
            // yields (0,0,1).
            if (absX > absY)
            {
                if (absX > absZ)
                {
                    return new Vector3D(1, 0, 0);
                }
                return new Vector3D(0, 0, 1);
            }
            else
            {
                if (absY > absZ)
                {
                    return new Vector3D(0, 1, 0);
                }
                return new Vector3D(0, 0, 1);
            }
        }

        public OrientationRecord CreateTranspose()
        {
            // The new rows are the old columns, so DefaultXOrientation transposes to X (0,-1,0), Y
            // (0,0,-1), Z (1,0,0).
            return new OrientationRecord
            {
                X = new Vector3D(X.X, Y.X, Z.X),
                Y = new Vector3D(X.Y, Y.Y, Z.Y),
                Z = new Vector3D(X.Z, Y.Z, Z.Z),
            };
        }

        public bool Equals(OrientationRecord other)
        {
            // Vector3D == compares components exactly, so records that differ only by rounding are
            // unequal.
            return X == other.X && Y == other.Y && Z == other.Z;
        }

        public override int GetHashCode()
        {
            return X.GetHashCode() ^ Y.GetHashCode() ^ Z.GetHashCode();
        }

        public override bool Equals(object obj)
        {
            // Any object that is not an OrientationRecord, including null, returns false.
            if (!(obj is OrientationRecord))
            {
                return false;
            }
            return Equals((OrientationRecord)obj);
        }

        public static bool operator ==(OrientationRecord record1, OrientationRecord record2)
        {
            return record1.Equals(record2);
        }

        public static bool operator !=(OrientationRecord record1, OrientationRecord record2)
        {
            return !record1.Equals(record2);
        }

        public override string ToString()
        {
            // Each vector is written on its own line between CRLF breaks.
            return "\r\n" + X.ToString() + "\r\n" + Y.ToString() + "\r\n" + Z.ToString() + "\r\n";
        }
    }
}
