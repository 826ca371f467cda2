using System;
namespace Vallerix.Geometry
{
    /// <summary>
    /// Homogeneous 4x4 matrix, indexed [row, column]. Rotations are set so that the matrix times a
    /// column vector rotates it, as EulerAngle reads them.
    /// </summary>
    public class Matrix3D
    {
        private double[,] _m = new double[4, 4];
        /// <summary>
        /// Starts as the identity.
        /// </summary>
        public Matrix3D()
        {
            for (int i = 0; i < 4; i++)
                _m[i, i] = 1;
        }
        public double this[int i, int j]
        {
            get { return _m[i, j]; }
            set { _m[i, j] = value; }
        }
        public void SetToRotation(EulerAngle ea)
        {
            Quaternion q = new Quaternion(ea);
            Vector3D axis = new Vector3D(q.X, q.Y, q.Z);
            SetToRotation(2 * Math.Atan2(axis.Magnitude, q.W), axis);
        }
        /// <summary>
        /// Right-handed rotation by angle (radians) about axis; a zero axis gives the identity.
        /// </summary>
        public void SetToRotation(double angle, Vector3D axis)
        {
            Vector3D u = new Vector3D(axis.I, axis.J, axis.K);
            u.Normalize();
            double c = Math.Cos(angle), s = Math.Sin(angle), t = 1 - c;
            double x = u.I, y = u.J, z = u.K;
            if (u.Magnitude == 0)
            {
                c = 1;
                s = t = 0;
            }
            _m = new double[4, 4];
            _m[0, 0] = c + x * x * t;
            _m[0, 1] = x * y * t - z * s;
            _m[0, 2] = x * z * t + y * s;
            _m[1, 0] = x * y * t + z * s;
            _m[1, 1] = c + y * y * t;
            _m[1, 2] = y * z * t - x * s;
            _m[2, 0] = x * z * t - y * s;
            _m[2, 1] = y * z * t + x * s;
            _m[2, 2] = c + z * z * t;
            _m[3, 3] = 1;
        }
        public void Transpose()
        {
            double[,] m = new double[4, 4];
            for (int i = 0; i < 4; i++)
                for (int j = 0; j < 4; j++)
                    m[i, j] = _m[j, i];
            _m = m;
        }
    }
}
