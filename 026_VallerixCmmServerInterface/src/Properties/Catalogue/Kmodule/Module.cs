/*
 * Builds a module from a chain of joint definitions. The constructor looks up each named top-level
 * joint, clones it under this module and keeps the clones in the given order as sub-objects.
 * Calculate feeds those joints, in that order, into a kinematic Model and takes the module's
 * Position, Offset and Alignment from the result.
 */
using System;

using Vallerix.Cmm.Server.Interface;
using Vallerix.Math.Kinematics;
using Vallerix.Math;
using Vallerix.Cmm.Server.Interface.Properties.Catalogue.Kbase;
using Vallerix.Cmm.Server.Interface.Properties.Catalogue.Kjoint;
using Vallerix.Cmm.Driver.Interface.v400;
using Joint = Vallerix.Cmm.Server.Interface.Properties.Catalogue.Kjoint.Joint;

namespace Vallerix.Cmm.Server.Interface.Properties.Catalogue.Kmodule
{
    public class Module : Kbase.Base, IKmodule
    {
        public Module() : base(null, null)
        {
            
        }

        public Module(string name, string parent, params string[] joints)
            : base(name, parent)
        {
            if (joints != null)
            {
                foreach (string s in joints)
                {
                    // Only objects with a null parent match, so each name must refer to a
                    // top-level definition. An unknown name or a non-joint object throws after
                    // this module has already been registered.
                    IKbase joint = Kbase.Base.Find(s, null);
                    if (joint != null)
                    {
                        if (joint is Joint)
                        {
                            IKbase j = ((Joint)joint).Clone(s, this.ID);
                            sub_objects.Add(j);
                        }
                        else
                        {
                            throw new Exception("Module " + this.Name + ": joint with name " + s + " is not defined as a joint, could not set property Joints");
                        }
                    }
                    else
                    {
                        throw new Exception("Module " + this.Name + ": joint with name " + s + " does not exist, could not set property Joints");
                    }
                }
            }
        }
        
        public ListSerializable<Joint> Joint
        {
            get
            {
                // Builds a new list on each read, so edits to the returned list do not change the
                // module. Entries that are not Joint come out as null.
                ListSerializable<Joint> joints = new ListSerializable<Joint>();
                foreach (IKbase sub_obj in this.sub_objects)
                {
                    joints.Add(sub_obj as Joint);
                }
                return joints;
            }

            protected set
            {
                ListSerializable<IKbase> joints = new ListSerializable<IKbase>();
                foreach (IKbase o in value)
                {
                    joints.Add(o as IKbase);
                }
                this.sub_objects = joints;
                // Subscribers run only when the chain is replaced through this setter, not when
                // the constructor adds joints.
                this.UpdateJoints();
            }
        }

        protected event System.Action JointsUpdated;
        public void UpdateJoints()
        {
            if (this.JointsUpdated != null)
            {
                this.JointsUpdated();
            }
        }

        protected Model Compute()
        {
            Model heterochain = new Model();
            foreach (Joint joint in this.Joint)
            {
                heterochain.Joints.Add(joint.getJoint());
            }
            heterochain.Compute();
            return heterochain;
        }

        override public void Calculate()
        {
            Model heterochain = this.Compute();
            if (heterochain.Joints.Count > 0)
            {
                // The last joint's frame gives the alignment: Z becomes Primary, the negated Y
                // becomes Secondary and X becomes Tertiary. For example, a Y of (0, 1, 0) yields a
                // Secondary of (0, -1, 0).
                Vector3 x = heterochain.Joints[heterochain.Joints.Count - 1].X;
                Vector3 y = heterochain.Joints[heterochain.Joints.Count - 1].Y;
                Vector3 z = heterochain.Joints[heterochain.Joints.Count - 1].Z;

                this.alignment.Primary = z.ToArray();
                this.alignment.Secondary = (-y).ToArray();
                this.alignment.Tertiary = x.ToArray();

                Vector3 o = heterochain.Joints[heterochain.Joints.Count - 1].Position;
                this.offset = o.ToArray();
            }
            // Set even for an empty chain, while the alignment and offset then keep their previous
            // values.
            this.position = heterochain.Position.ToArray();
        }
    }
}
