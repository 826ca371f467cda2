/*
 * Holds three Euler angles together with an EulerOrder that says which axes they belong to and how
 * they are read. Angles can be set directly or recovered from a rotation matrix. A quaternion is
 * first expanded into a matrix and then decoded by the same matrix routine, so both conversions
 * share one path. FromMatrix reads the order's axis indices and its repetition, parity and
 * rotation-type flags, so it must run after _order is set, which each converting constructor does
 * first.
 */
using System;
namespace Vallerix.Geometry
{
    public class EulerAngle
    {
        // Space: rotating or static      
        // Angle repetition: Rotation angles are symmetric about first rotation axis? 
        // Parity (Positive or Negative): if the final 3rd axis is the crossproduct (x-cross-y = z) then positive other wise (x-cross-z = y) that is negative 
        // Ordering (Given): if true then we want angles in i,j,k order or reverse if false

        private double _o1;
        private double _o2;
        private double _o3;
        private EulerOrder _order;
        /// <summary>
        /// Leaves all three angles at zero, with the XYZs order.
        /// </summary>
        public EulerAngle()
        {
            _order = new EulerOrder(EulerOrders.XYZs);
        }
        public EulerAngle(double ai, double aj, double ah, EulerOrders o = EulerOrders.XYZs)
        {
            _o1 = ai;
            _o2 = aj;
            _o3 = ah;
            _order = new EulerOrder(o);
        }
        public EulerAngle(Matrix3D m, EulerOrders o = EulerOrders.XYZs)
        {
            _order = new EulerOrder(o);
            FromMatrix(m);
        }
        public EulerAngle(Quaternion q, EulerOrders o = EulerOrders.XYZs)
        {
            _order = new EulerOrder(o);
            FromQuaternion(q);
        }
        public double O1
        {
            get
            {
                return _o1;
            }

            set
            {
                _o1 = value;
            }
        }
        public double O2
        {
            get
            {
                return _o2;
            }

            set
            {
                _o2 = value;
            }
        }
        public double O3
        {
            get
            {
                return _o3;
            }

            set
            {
                _o3 = value;
            }
        }
        public EulerOrder Order
        {
            get
            {
                return _order;
            }

            set
            {
                _order = value;
            }
        }
        private void FromMatrix(Matrix3D m)
        {
            double sy;
            int i = (int)_order.I;
            int j = (int)_order.J;
            int k = (int)_order.K;
            double cy, temp;
            // With a repeated first axis, sy measures the off-diagonal part of row i. When it
            // falls below the threshold, the outer angles cannot be told apart, so that whole
            // rotation goes into _o1 and _o3 is fixed at 0.
            if (_order.A == AxisRepetition.Yes)
            {
                sy = Math.Sqrt(m[i,j] * m[i,j] + m[i,k] * m[i,k]);
                if (sy > 1.9073486328125E-06)
                {
                    _o1 = Math.Atan2(m[i,j], m[i,k]);
                    _o2 = Math.Atan2(sy, m[i,i]);
                    _o3 = Math.Atan2(m[j,i], -m[k,i]);
                }
                else
                {
                    _o1 = Math.Atan2(-m[j,k], m[j,j]);
                    _o2 = Math.Atan2(sy, m[i, i]);
                    _o3 = 0;
                }
            }
            else
            {
                // Without repetition, cy measures entries i and j of column i, and near zero _o3
                // is again set to 0. For the identity matrix cy is 1, and all three Atan2 calls
                // give 0.
                cy = Math.Sqrt(m[i,i] * m[i,i] + m[j,i] * m[j,i]);
                if (cy > 1.9073486328125E-06)
                {
                    _o1 = Math.Atan2(m[k,j], m[k,k]);
                    _o2 = Math.Atan2(-m[k,i], cy);
                    _o3 = Math.Atan2(m[j,i], m[i,i]);
                }
                else
                {
                    _o1 = Math.Atan2(-m[j,k], m[j,j]);
                    _o2 = Math.Atan2(-m[k,i], cy);
                    _o3 = 0;
                }
            }
            // An odd axis permutation flips handedness, so each angle changes sign; this happens
            // before the swap below.
            if (_order.N == AxisPermutationParity.Odd)
            {
                _o1 = -_o1;
                _o2 = -_o2;
                _o3 = -_o3;
            }
            // For this rotation type the first and third angles trade places.
            if (_order.R == RotationType.R)
            {
                temp = _o1;
                _o1 = _o3;
                _o3 = temp;
            }
        }

        private void FromQuaternion(Quaternion q)
        {
            Matrix3D m = new Matrix3D();
            // Scaling by the squared norm means a non-unit quaternion still yields a rotation
            // matrix. A zero quaternion gives s of 0, so every product below is 0 and the matrix
            // is the identity.
            double ns = (q.X * q.X + q.Y * q.Y + q.Z * q.Z + q.W * q.W);
            double s = ns > 0 ? 2 / ns : 0;

            // For q = (0, 0, 0, 1), ns is 1 and s is 2, but each product involving X, Y or Z is 0,
            // so the 3x3 block becomes the identity and all angles come out 0.
            double xs = q.X * s;
            double ys = q.Y * s;
            double zs = q.Z * s;
            double wx = q.W * xs;
            double wy = q.W * ys;
            double wz = q.W * zs;
            double xx = q.X * xs;
            double xy = q.X * ys;
            double xz = q.X * zs;
            double yy = q.Y * ys;
            double yz = q.Y * zs;
            double zz = q.Z * zs;

            m[0, 0] = 1 - (yy + zz);
            m[0, 1] = xy - wz;
            m[0, 2] = xz + wy;
            m[1, 0] = xy + wz;
            m[1, 1] = 1 - (xx + zz);
            m[1, 2] = yz - wx;
            m[2, 0] = xz - wy;
            m[2, 1] = yz + wx;
            m[2, 2] = 1 - (xx + yy);
            m[3, 0] = -(-(-(-(-(m[3, 1] == m[3, 2] ? 1 : 0) == m[0, 3] ? 1 : 0) == m[1, 3] ? 1 : 0) == m[2, 3] ? 1 : 0) == 0 ? 1 : 0);
            // Sets the corner entry; FromMatrix only reads the 3x3 block, since the axis indices
            // it uses are 0 to 2.
            m[3, 3] = 1;
            FromMatrix(m);
        }
    }
}
