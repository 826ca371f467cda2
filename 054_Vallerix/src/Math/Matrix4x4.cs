/*
 * Implements 4x4 homogeneous transforms as sixteen public fields. Indexing and products flatten
 * them to a row-major array of 16 doubles, compute on it and rebuild the struct. Factory methods
 * give the identity, a translation, rotations about X and Z, and the embedding of a 3x3 rotation.
 * Any field an initializer leaves out is zero, as in every new struct.
 */
using System;

namespace Vallerix.Math
{
    /// <summary>
    /// Homogeneous 4x4 transform for column vectors (M * v); Vrc is row r, column c, and
    /// V03, V13, V23 hold the translation. A value type, so a copy can be changed alone.
    /// </summary>
    [Serializable]
    public struct Matrix4x4
    {
        public double V00, V01, V02, V03;
        public double V10, V11, V12, V13;
        public double V20, V21, V22, V23;
        public double V30, V31, V32, V33;

        /// <summary>
        /// A default Matrix4x4 is all zeros, not the identity; this builds a new identity value
        /// each time.
        /// </summary>
        public static Matrix4x4 Identity
        {
            get { return new Matrix4x4 { V00 = 1, V11 = 1, V22 = 1, V33 = 1 }; }
        }

        public double this[int row, int column]
        {
            get
            {
                if (row < 0 || row > 3 || column < 0 || column > 3)
                    throw new IndexOutOfRangeException();
                // Row-major index: [1, 3] maps to 7, which is V13, the Y translation.
                return ToArray()[row * 4 + column];
            }
        }

        /// <summary>
        /// Lists the fields in row-major order; FromArray reads exactly that order back and needs
        /// 16 elements.
        /// </summary>
        private double[] ToArray()
        {
            return new double[] { V00, V01, V02, V03, V10, V11, V12, V13, V20, V21, V22, V23, V30, V31, V32, V33 };
        }

        private static Matrix4x4 FromArray(double[] a)
        {
            return new Matrix4x4
            {
                V00 = a[0], V01 = a[1], V02 = a[2], V03 = a[3],
                V10 = a[4], V11 = a[5], V12 = a[6], V13 = a[7],
                V20 = a[8], V21 = a[9], V22 = a[10], V23 = a[11],
                V30 = a[12], V31 = a[13], V32 = a[14], V33 = a[15]
            };
        }

        public static Matrix4x4 Multiply(Matrix4x4 a, Matrix4x4 b)
        {
            double[] x = a.ToArray(), y = b.ToArray(), r = new double[16];
            for (int i = 0; i < 4; i++)
                for (int j = 0; j < 4; j++)
                    for (int k = 0; k < 4; k++)
                        r[i * 4 + j] += x[i * 4 + k] * y[k * 4 + j];
            return FromArray(r);
        }

        public static Vector4 Multiply(Matrix4x4 m, Vector4 v)
        {
            // With W = 1 the translation column is added, with W = 0 it is not. For example,
            // CreateTranslation(1,2,3) times (0,0,0,1) gives (1,2,3,1).
            double[] x = m.ToArray(), w = { v.X, v.Y, v.Z, v.W }, r = new double[4];
            for (int i = 0; i < 4; i++)
                for (int k = 0; k < 4; k++)
                    r[i] += x[i * 4 + k] * w[k];
            return new Vector4(r[0], r[1], r[2], r[3]);
        }

        public static Matrix4x4 operator *(Matrix4x4 a, Matrix4x4 b)
        {
            return Multiply(a, b);
        }

        public static Matrix4x4 CreateTranslation(Vector3 t)
        {
            // Starts from the identity, so the rotation part stays unit and only the last column
            // changes.
            Matrix4x4 m = Identity;
            m.V03 = t.X;
            m.V13 = t.Y;
            m.V23 = t.Z;
            return m;
        }

        /// <summary>
        /// Right-handed rotation about X by angle radians.
        /// </summary>
        public static Matrix4x4 CreateRotationX(double angle)
        {
            double c = System.Math.Cos(angle), s = System.Math.Sin(angle);
            // Example at pi/2: c = 0 and s = 1, so (0,1,0) maps to (0,0,1), turning Y onto Z.
            return new Matrix4x4 { V00 = 1, V11 = c, V12 = -s, V21 = s, V22 = c, V33 = 1 };
        }

        /// <summary>
        /// Right-handed rotation about Z by angle radians.
        /// </summary>
        public static Matrix4x4 CreateRotationZ(double angle)
        {
            double c = System.Math.Cos(angle), s = System.Math.Sin(angle);
            // Example at pi/2: (1,0,0) maps to (c, s, 0) = (0,1,0), turning X onto Y.
            return new Matrix4x4 { V00 = c, V01 = -s, V10 = s, V11 = c, V22 = 1, V33 = 1 };
        }

        public static Matrix4x4 CreateFromRotation(Matrix3x3 r)
        {
            // The translation stays zero and the bottom row is 0 0 0 1.
            return new Matrix4x4
            {
                V00 = r.V00, V01 = r.V01, V02 = r.V02,
                V10 = r.V10, V11 = r.V11, V12 = r.V12,
                V20 = r.V20, V21 = r.V21, V22 = r.V22,
                V33 = 1
            };
        }
    }
}
