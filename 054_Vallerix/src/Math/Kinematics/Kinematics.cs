/*
 * Builds a chain of joints, each described by alpha, theta, radius and offset parameters.
 * Joint.Compute rebuilds its link transform through Matrix.Compute and multiplies it onto the
 * transform passed in. It then records the joint's position, its displacement from the previous
 * position and its rotated unit axes. It returns the product so it can be passed to the following
 * joint. JointCollection is a list of joints whose Add overloads build each joint from those
 * parameters.
 */
using System;
using System.Collections.Generic;

namespace Vallerix.Math.Kinematics
{
    [Serializable]
    public class Joint
    {
        public Matrix Matrix { get; private set; }
        public Vector3 Position { get; set; }

        private Vector3 x = new Vector3(1, 0, 0);
        public Vector3 X { get { return x; } }

        private Vector3 y = new Vector3(0, 1, 0);
        public Vector3 Y { get { return y; } }

        private Vector3 z = new Vector3(0, 0, 1);
        public Vector3 Z { get { return z; } }
        private Vector3 offset = new Vector3(0, 0, 0);
        public Vector3 Offset { get { return offset; } }
        public Parameters Parameters { get; set; }

        public Joint(Parameters parameters)
        {
            this.Matrix = new Matrix();

            this.Position = new Vector3(0, 0, 0);
            this.Parameters = parameters;
        }

        public Joint(double alpha = 0.0, double theta = 0.0, double radius = 0.0, double offset = 0.0) : 
            this(new Parameters(alpha, theta, radius, offset))
        {
          
        }

        public Matrix4x4 Compute(Matrix4x4 transformMatrix, Vector4 referencePosition)
        {
            // Parameters are read on every call, so changes to them take effect at the next
            // Compute.
            this.Matrix.Compute(Parameters);

            // The reference point is mapped before and after this joint's transform is appended,
            // so Offset is the step this joint adds.
            var prevPosition = Matrix4x4.Multiply(transformMatrix, referencePosition).ToVector3();
            transformMatrix *= Matrix.Transform;
            Position = Matrix4x4.Multiply(transformMatrix, referencePosition).ToVector3();

            this.offset = this.Position - prevPosition;

            Matrix4x4 m = transformMatrix;
            // Zeroing the translation column leaves only the rotation, so the unit points below
            // yield axis directions, not positions.
            m.V03 = m.V13 = m.V23 = 0.0; // TranslationComponent Off
            Vector4 ref_x = new Vector4(1.0, 0.0, 0.0, 1.0);
            Vector4 ref_y = new Vector4(0.0, 1.0, 0.0, 1.0);
            Vector4 ref_z = new Vector4(0.0, 0.0, 1.0, 1.0);

            this.x = Matrix4x4.Multiply(m, ref_x).ToVector3();
            this.y = Matrix4x4.Multiply(m, ref_y).ToVector3();
            this.z = Matrix4x4.Multiply(m, ref_z).ToVector3();

            return transformMatrix;
        }        
    }

    [Serializable]
    public class JointCollection : List<Joint>
    {
        public void Add(Parameters parameters)
        {
            base.Add(new Joint(parameters));
        }

        /// <summary>
        /// Add with no arguments picks this overload and appends a joint whose parameters are all
        /// zero.
        /// </summary>
        public void Add(double alpha = 0.0, double theta = 0.0, double radius = 0.0, double offset = 0.0)
        {
            this.Add(new Joint(alpha, theta, radius, offset));
        }
    }

    public class Matrix
    {
        public Matrix4x4 Transform { get; set; }
        public Matrix4x4 X { get; set; }
        public Matrix4x4 Z { get; set; }

        public void Compute(Parameters parameters)
        {
            // Z translates along z by Offset and rotates by Theta. X translates along x by Radius
            // and rotates by Alpha. Transform multiplies Z by X in that order.
            Z = Matrix4x4.Multiply(Matrix4x4.CreateTranslation(new Vector3(0, 0, parameters.Offset)), Matrix4x4.CreateRotationZ(parameters.Theta));
            X = Matrix4x4.Multiply(Matrix4x4.CreateTranslation(new Vector3(parameters.Radius, 0, 0)), Matrix4x4.CreateRotationX(parameters.Alpha));
            
            Transform = Matrix4x4.Multiply(Z, X);
        }
    }
}
