/*
 * Kinematic joint with its parameters and mounting. getJoint builds a Math.Kinematics.Joint from
 * the parameters in radians, and Calculate copies that joint's Z, Y and X axes into primary,
 * secondary and tertiary alignment, and its offset and position into the inherited fields.
 */
namespace Vallerix.Cmm.Server.Interface.Properties.Catalogue.Kjoint
{
    public class Joint : Kbase.Base, IKjoint
    {
        public Joint() : this(null, null)
        {

        }
        ~Joint()
        {
        }

        /// <summary>
        /// returns Math.Kinematics.Joint object corresponding to Kjoint.Joint
        /// </summary>
        /// <returns>math joint</returns>
        public Math.Kinematics.Joint getJoint()
        {
            // Built fresh on each call, so later edits to Parameters take effect at the next
            // Calculate.
            return new Math.Kinematics.Joint(parameters.getParameters());
        }

        private Parameters.Parameters parameters = new Parameters.Parameters();
        public Parameters.Parameters Parameters { get { return parameters; } }

        
        public Joint(string name, string parent) : base(name, parent)
        {
            Mounting = new Mounting.Mounting();
        }

        public Mounting.Mounting Mounting { get; private set; }
 
        public override void Calculate()
        {
            Math.Kinematics.Joint tmp = getJoint();

            //alignment
            alignment.Primary = tmp.Z.ToArray();
            alignment.Secondary = tmp.Y.ToArray();
            alignment.Tertiary = tmp.X.ToArray();

            //offset
            offset = tmp.Offset.ToArray();

            //position
            position = tmp.Position.ToArray();
        }
    }
}
