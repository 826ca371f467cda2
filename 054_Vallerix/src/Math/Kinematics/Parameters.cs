/*
 * Holds the four Denavit-Hartenberg values of one joint as plain settable numbers with no checks,
 * and is marked serializable.
 */
using System;

namespace Vallerix.Math.Kinematics
{
    /// <summary>
    /// Denavit-Hartenberg parameters of one joint; angles in radians.
    /// </summary>
    [Serializable]
    public class Parameters
    {
        public double Alpha { get; set; }
        public double Theta { get; set; }
        public double Radius { get; set; }
        public double Offset { get; set; }

        /// <summary>
        /// Argument order is alpha, theta, radius, offset, which differs from the property order
        /// only by name.
        /// </summary>
        public Parameters(double alpha, double theta, double radius, double offset)
        {
            Alpha = alpha;
            Theta = theta;
            Radius = radius;
            Offset = offset;
        }
    }
}
