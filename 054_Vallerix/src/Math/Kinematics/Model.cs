/*
 * Computes the end pose of a serial chain. Starting from the identity, each joint in list order
 * takes the transform so far and the homogeneous origin and returns the next transform. The final
 * transform applied to (0,0,0,1) gives Position, which is the transform's translation column.
 */
using System;

namespace Vallerix.Math.Kinematics
{
    /// <summary>
    /// A chain of joints; Compute runs them in list order from the identity.
    /// </summary>
    public class Model
    {
        private JointCollection joints = new JointCollection();
        public JointCollection Joints { get { return joints; } }

        public Matrix4x4 Transform { get; private set; }
        public Vector3 Position { get; private set; }

        /// <summary>
        /// Transform and Position are all-zero defaults until this runs, and they are not refreshed
        /// when the joints change.
        /// </summary>
        public void Compute()
        {
            Matrix4x4 transform = Matrix4x4.Identity;
            Vector4 reference = new Vector4(0.0, 0.0, 0.0, 1.0);
            foreach (Joint joint in joints)
            {
                transform = joint.Compute(transform, reference);
            }
            Transform = transform;
            Position = Matrix4x4.Multiply(transform, reference).ToVector3();
        }
    }
}
