/*
 * Checks Euler angle conversions to and from quaternions and rotation matrices, including matrices
 * at gimbal lock. Also checks that the default angle order rotates about the fixed axes X, then Y,
 * then Z. A scan normal is carried through the matrix path and the quaternion path of two drivers,
 * and Coord3d is built from a plane, a line and a point. The aliases make EulerAngle, Quaternion
 * and EulerOrders resolve to Vallerix.Geometry, because Vallerix.Math.Geometry also declares types
 * with these names.
 */
using System;
using Vallerix.Geometry;
using Vallerix.Math.Geometry;
using Xunit;
using EulerAngle = Vallerix.Geometry.EulerAngle;
using Quaternion = Vallerix.Geometry.Quaternion;
using EulerOrders = Vallerix.Geometry.EulerOrders;

namespace VallerixMath.Tests
{
    public class GeometryTests
    {
        [Theory]
        [InlineData(EulerOrders.XYZs)]
        [InlineData(EulerOrders.XZYs)]
        [InlineData(EulerOrders.ZYXr)]
        [InlineData(EulerOrders.ZXZs)]
        [InlineData(EulerOrders.YXYr)]
        public void Euler_Quaternion_RoundTrip(EulerOrders order)
        {
            // Two quaternions built from the same angles must agree, and O1 must keep the first
            // angle exactly as given.
            EulerAngle ea = new EulerAngle(0.3, 0.5, 0.7, order);
            Quaternion q = new Quaternion(ea);
            Quaternion q2 = new Quaternion(ea);
            Assert.Equal(q.W, q2.W, 12);
            Assert.Equal(0.3, ea.O1, 12);

            // Angles may come back as another set for the same rotation, so compare quaternions.
            Quaternion back = new Quaternion(new EulerAngle(q, order));
            // For unit quaternions the absolute dot product is 1 only when both give the same
            // rotation; Abs accepts q and -q, which are the same rotation.
            Assert.Equal(1.0, Math.Abs(q.X * back.X + q.Y * back.Y + q.Z * back.Z + q.W * back.W), 9);
        }

        /// <summary>
        /// A middle angle of plus or minus 90 degrees couples the first and third angles, so
        /// several angle sets fit one matrix; the test compares the rebuilt matrix, not the angles.
        /// </summary>
        [Theory]
        [InlineData(EulerOrders.XYZs, 10, 90, 25)]
        [InlineData(EulerOrders.XYZs, 10, -90, 25)]
        [InlineData(EulerOrders.ZYXs, 15, 90, 35)]
        public void Euler_FromMatrix_AtGimbalLock_GivesTheSameRotation(EulerOrders order, double a, double b, double c)
        {
            Matrix3D m = new Matrix3D();
            m.SetToRotation(new EulerAngle(a * Math.PI / 180, b * Math.PI / 180, c * Math.PI / 180, order));
            Matrix3D back = new Matrix3D();
            back.SetToRotation(new EulerAngle(m, order));
            for (int i = 0; i < 3; i++)
                for (int k = 0; k < 3; k++)
                    Assert.Equal(m[i, k], back[i, k], 9);
        }

        [Fact]
        public void StaticXyz_RotatesAboutX_ThenY_ThenZ()
        {
            Matrix3D m = new Matrix3D();
            // With no order given, the matrix must equal turning by 0.3 about X, then 0.5 about Y,
            // then 0.7 about Z.
            m.SetToRotation(new EulerAngle(0.3, 0.5, 0.7));
            // At first w is the same array as v, but Rotate returns a new array each time, so v
            // still holds 1, 2, 3 when it is used below.
            double[] v = { 1, 2, 3 }, w = v;
            w = Rotate(0.3, new Vector3D(1, 0, 0), w);
            w = Rotate(0.5, new Vector3D(0, 1, 0), w);
            w = Rotate(0.7, new Vector3D(0, 0, 1), w);
            double[] u = Apply(m, v);
            for (int i = 0; i < 3; i++) Assert.Equal(w[i], u[i], 9);
        }

        [Fact]
        public void ScanNormal_RoundTrip_ThroughMatrixAndRotation()
        {
            // n is a unit vector: 0.2304 + 0.36 + 0.4096 = 1. Turning +Z about z × n by the angle
            // between them carries +Z onto n, and the cosine of that angle is 0.64.
            Vector3d n = new Vector3d(0.48, -0.6, 0.64);
            Vector3d axis = Vector3d.zAxis.Cross(n);
            double angle = Vector3d.zAxis.AngleTo(n);

            // as the PMAC driver: matrix -> Euler angles -> transposed matrix applied to +Z
            Matrix3D m = new Matrix3D();
            m.SetToRotation(angle, axis);
            EulerAngle ea = new EulerAngle(m);
            Matrix3D m2 = new Matrix3D();
            m2.SetToRotation(ea);
            // The transposed matrix applied to +Z must give back n, rounded to 9 places.
            m2.Transpose();
            Vector3D z = Vector3D.zAxis;
            z.TransformBy(m2);
            Assert.Equal(new[] { 0.48, -0.6, 0.64 }, new[] { Math.Round(z.I, 9), Math.Round(z.J, 9), Math.Round(z.K, 9) });

            // as the device driver: quaternion -> Euler angles -> rotation by the order's name
            var ea2 = new Vallerix.Math.Geometry.EulerAngle(new Vallerix.Math.Geometry.Quaternion(axis, angle));
            Rotation r = Rotation.FromEulerAngles(ea2.O1, ea2.O2, ea2.O3, ea2.Order.ToString());
            Vector3d back = Vector3d.zAxis.Rotate(r);
            // A cross product of length zero shows that the two vectors are parallel, and a dot
            // product near 1 rules out the opposite direction.
            Assert.Equal(0, back.Cross(n).Norm, 9);
            Assert.True(back.Dot(n) > 0.999999);

            // A bare axis sequence such as "XYZ" is rejected, so only a name in the form of the
            // order's own name is accepted.
            Assert.Throws<ArgumentException>(() => Rotation.FromEulerAngles(0, 0, 0, "XYZ"));
        }

        [Fact]
        public void Coord3d_FromPlaneLineAndPoint()
        {
            Plane3d plane = new Plane3d(new Point3d(0, 0, 5), new Point3d(1, 0, 5), new Point3d(0, 1, 5));
            Line3d side = new Line3d(new Point3d(2, 0, 7), new Point3d(2, 10, 7));
            // The plane is z = 5, and the line runs along Y at x = 2, z = 7. The origin "2, 3, 5"
            // takes x from the line, y from the point and z from the plane.
            Coord3d cs = new Coord3d(plane, side, new Point3d(7, 3, 1));

            Assert.Equal("2, 3, 5", cs.Origin.ToString());
            Assert.Equal(1, cs.Xaxis.X, 12);
            Assert.Equal(1, cs.Yaxis.Y, 12);
            Assert.Equal(1, cs.Zaxis.Z, 12);
            Assert.True(cs.Xaxis.IsOrthogonalTo(cs.Yaxis));
            Assert.False(cs.Xaxis.IsOrthogonalTo(new Vector3d(1, 1, 0)));
            // Projecting (9, 8, 1) onto the line keeps y = 8 and moves the point to the line's x =
            // 2 and z = 7.
            Assert.Equal("2, 8, 7", new Point3d(9, 8, 1).ProjectionTo(side).ToString());
        }

        private static double[] Rotate(double angle, Vector3D axis, double[] v)
        {
            Matrix3D m = new Matrix3D();
            m.SetToRotation(angle, axis);
            return Apply(m, v);
        }

        /// <summary>
        /// Multiplies the matrix by a column vector, so r[i] is the sum of m[i, k] * v[k].
        /// </summary>
        private static double[] Apply(Matrix3D m, double[] v)
        {
            double[] r = new double[3];
            for (int i = 0; i < 3; i++)
                for (int k = 0; k < 3; k++)
                    r[i] += m[i, k] * v[k];
            return r;
        }
    }
}
