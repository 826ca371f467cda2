/*
 * Numeric parameter tied to a named joint. Setting Act stores the value, then finds the joint
 * under the parent through Kbase.Base.Find and writes the clamped value into its Theta.
 */
namespace Vallerix.Cmm.Server.Interface.Properties.Catalogue.Khead
{
    /// <summary>
    /// common to all joints that are in Head module, so that their act property is set directly when changed
    /// </summary>
    public class ParamNumberJoint : ParamNumber
    {
        protected string parent;
        protected string joint;

        public ParamNumberJoint(string parent)
        {
            this.parent = parent;
        }

        public string Parent
        {
            get { return parent; }
            protected set { parent = value; }
        }

        public string Joint
        {
            get { return joint; }
            // Reassigning Act after the name changes pushes the stored value to the newly named
            // joint at once.
            set { joint = value; Act = act; }
        }

        public override double Act
        {
            get
            {
                return base.Act;
            }
            set
            {
                base.Act = value;

                // With no joint name, or when Find returns null, only the stored value changes. A
                // found object that is not an IKjoint throws.
                if (joint != null)
                {
                    IKbase tmp = Kbase.Base.Find(joint, parent);
                    if (tmp != null)
                    {
                        IKjoint j = tmp as IKjoint;
                        if (j != null)
                        {
                            j.Parameters.Theta = base.Act;
                            return;
                        }
                        throw new System.Exception(this.GetType().Name + ": the joint " + joint + " is not a valid joint found in " +
                            tmp.Name + " module's joints collection, could not retrieve joint from collection and set property Act");
                    }
                }
            }
        }
    }
}
