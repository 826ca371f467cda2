/*
 * Pair of mounting types for a joint: M0 for the connected subpart and M1 for this module's
 * branch. The parameterless constructor leaves both at default(MountingTypes).
 */
namespace Vallerix.Cmm.Server.Interface.Properties.Catalogue.Kjoint.Mounting
{
    public class Mounting : Property
    {
        public Mounting()
        {
        }

        public Mounting(MountingTypes m0, MountingTypes m1)
        {
            this.m0 = m0;
            this.m1 = m1;
        }

        private MountingTypes m0;
        private MountingTypes m1;

        /// <summary>
        /// subModule (the connected subpart)
        /// </summary>
        public MountingTypes M0 { get { return m0; } set { m0 = value; } }

        /// <summary>
        /// this module (branch)
        /// </summary>
        public MountingTypes M1 { get { return m1; } set { m1 = value; } }
    }
}
