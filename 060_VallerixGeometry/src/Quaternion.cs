using System;
namespace Vallerix.Geometry
{
    /// <summary>
    /// A Quaternion is a 4-dimensional vector in geometry.
    /// All rotations are performed with Quaternions.
    /// </summary>
    public class Quaternion
    {
        private double _x;
        private double _y;
        private double _z;
        private double _w;
        /// <summary>
        /// Default constructor for Quaternion.
        /// </summary>
        public Quaternion()
        {

        }
        /// <summary>
        /// Constructor for custom X / Y / Z / W value of Quaternion.
        /// </summary>
        /// <param name="x">The X value.</param>
        /// <param name="y">The Y value.</param>
        /// <param name="z">The Z value.</param>
        /// <param name="w">The displacement (W)</param>
        public Quaternion(double x, double y, double z, double w)
        {
            _x = x;
            _y = y;
            _z = z;
            _w = w;
        }
        /// <summary>
        /// Constructor for converting EulerAngle to Quaternion.
        /// </summary>
        /// <param name="ea">The Euler Angle to convert.</param>
        public Quaternion(EulerAngle ea)
        {

            double[] q= new double[3];
            double c1,c2,c3,s1,s2,s3;
		    // I, J and K index a three-element array, so they must each be 0, 1 or 2 and together
		    // name every slot once.
		    int i = (int)ea.Order.I;
			int j = (int)ea.Order.J;
			int k = (int)ea.Order.K;
			int h = (int)ea.Order.H;
			q = new double[3];
            double a, b, d, s, x, y, z;
            // Local copies, so the caller's EulerAngle is left as it was.
            double o1 = ea.O1, o2 = ea.O2, o3 = ea.O3;

          // A rotating-frame order applies the same rotations in reverse sequence, so the first
          // and third angles are swapped before the shared formulas run.
          if (ea.Order.R == RotationType.R) {
	            s = o1; o1 = o3; o3 = s;
	        }
	        
	        // Odd axis orders are handled as their even counterpart by negating the middle angle
	        // here and the middle component after the product.
	        if (ea.Order.N == AxisPermutationParity.Odd) o2 = -o2;

	        // A quaternion encodes half of each rotation angle, so each angle is halved before
	        // taking sine and cosine.
	        y = o1 * 0.5f;
	        z = o2 * 0.5f;
	        x = o3 * 0.5f;

	        c2 = Math.Cos(y);
	        c3 = Math.Cos(z);
	        c1 = Math.Cos(x);
	        s2 = Math.Sin(y);
	        s3 = Math.Sin(z);
	        s1 = Math.Sin(x);
		
		    
		    b = c2 * c1;
	        d = c2 * s1;
	        a = s2 * c1;
	        s = s2 * s1;
			// When the first axis is repeated as the last, the first and third rotations share an
			// axis, which needs a different product.
			if (ea.Order.A == AxisRepetition.Yes) {
		        q[i] = c3 * (d + a);
		        q[j] = s3 * (b + s);
		        q[k] = s3 * (d - a);
		        _w = c3 * (b - s);
	        }
	        else {
		        q[i] = c3 * a - s3 * d;
		        q[j] = c3 * s + s3 * b;
		        q[k] = c3 * d - s3 * a;
		        _w = c3 * b + s3 * s;
	        }
	        if (ea.Order.N == AxisPermutationParity.Odd) q[j] = -q[j];

            // The slots were filled in axis order i, j, k, so reading them by fixed index maps
            // them back to X, Y and Z.
            _x = q[0]; _y = q[1]; _z = q[2];

        }
        /// <summary>
        /// The X value in Quaternion.
        /// </summary>
        public double X
        {
            get
            {
                return _x;
            }
            set
            {
                _x = value;
            }
        }
        /// <summary>
        /// The Y value in Quaternion.
        /// </summary>
        public double Y
        {
            get
            {
                return _y;
            }
            set
            {
                _y = value;
            }
        }
        /// <summary>
        /// The Z value in Quaternion.
        /// </summary>
        public double Z
        {
            get
            {
                return _z;
            }
            set
            {
                _z = value;
            }
        }
        /// <summary>
        /// The displacement (W) in Quaternion.
        /// </summary>
        public double W
        {
            get
            {
                return _w;
            }
            set
            {
                _w = value;
            }
        }
    }
}
