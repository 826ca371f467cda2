/*
 * Gives a joint-chain module a Manual.Continuous.AB head, parented to this module's ID. The head's
 * RefreshJoints is subscribed to JointsUpdated, so each UpdateJoints call refreshes it.
 */
using Vallerix.Cmm.Server.Interface.Properties.Catalogue.Khead;
using Vallerix.Cmm.Server.Interface.Properties.Catalogue.Kmodule;

namespace Vallerix.Cmm.Server.Interface.Properties.Catalogue.Khead.Manual.Continuous.AB
{
    public class Module : Kmodule.Module, IKhead
    {
        /// <summary>
        /// Passes a null name and parent and no joints.
        /// </summary>
        public Module()
            : this(null, null)
        {

        }

        public Module(string name, string parent, params string[] joints)
            : base(name, parent, joints)
        {
            this.Head = new Vallerix.Cmm.Server.Interface.Properties.Catalogue.Khead.Manual.Continuous.AB.Head.Head(this.ID);
            this.JointsUpdated += this.Head.RefreshJoints;
        }

        public Vallerix.Cmm.Server.Interface.Properties.Catalogue.Khead.Head Head
        {
            get;
            private set;
        } 
    }
}
