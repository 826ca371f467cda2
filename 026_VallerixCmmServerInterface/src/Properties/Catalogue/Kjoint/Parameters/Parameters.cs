/*
 * Joint parameters with alpha and theta in degrees, and radius and offset in millimetres.
 * getParameters converts only the two angles to radians and passes all four to
 * Math.Kinematics.Parameters, which Kjoint.Joint.getJoint uses to build the math joint.
 */
using System;

namespace Vallerix.Cmm.Server.Interface.Properties.Catalogue.Kjoint.Parameters
{
    public class Parameters : Property
    {
        public Parameters()
        {
        }

        public Parameters(double alpha, double theta, double radius, double offset)
        {
            this.alpha = alpha;
            this.theta = theta;
            this.radius = radius;
            this.offset = offset;
        }

        private double alpha;
        /// <summary>
        /// theta is overwritten by ParamNumberJoint's Act setter, so a head joint's current angle
        /// is kept here.
        /// </summary>
        private double theta;
        private double radius;
        private double offset;

        /// <summary>
        /// Returns Kinematics.Parameters object by converting alpha and theta to radians
        /// </summary>
        /// <returns>math Parameters</returns>
        public Math.Kinematics.Parameters getParameters()
        {
            // Example: alpha 90 gives 90 × π / 180 ≈ 1.5708 rad, and theta 0 stays 0. Radius and
            // offset pass through as millimetres.
            double alpha_rad = alpha * System.Math.PI / 180.0;
            double theta_rad = theta * System.Math.PI / 180.0;
            
            return new Math.Kinematics.Parameters(alpha_rad, theta_rad, radius, offset);
        }

        /// <summary>
        /// [degrees]
        /// </summary>
        public double Alpha { get { return alpha; } set { alpha = value;  } }

        /// <summary>
        ///  [degrees]
        /// </summary>
        public double Theta { get { return theta; } set { theta = value; } }


        /// <summary>
        ///  [mm]
        /// </summary>
        public double Radius { get { return radius; } set { radius = value; } }


        /// <summary>
        /// [mm]
        /// </summary>
        public double Offset { get { return offset; } set { offset = value; } }
    }
}
