/*
 * Gives a joint-chain module an Automatic.Continuous.A head, created with this module's ID as
 * parent. The head's RefreshJoints is subscribed to JointsUpdated, so each UpdateJoints call
 * refreshes the head.
 */
using Vallerix.Cmm.Server.Interface.Properties.Catalogue.Khead;
using Vallerix.Cmm.Server.Interface.Properties.Catalogue.Kmodule;

namespace Vallerix.Cmm.Server.Interface.Properties.Catalogue.Khead.Automatic.Continuous.A
{
    public class Module : Kmodule.Module, IKhead
    {
        public Module()
            : this(null, null)
        {

        }

        public Module(string name, string parent, params string[] joints)
            : base(name, parent, joints)
        {
            // This runs after the base constructor has assigned the ID and cloned the joints.
            this.Head = new Vallerix.Cmm.Server.Interface.Properties.Catalogue.Khead.Automatic.Continuous.A.Head.Head(this.ID);
            this.JointsUpdated += this.Head.RefreshJoints;
        }

        public Vallerix.Cmm.Server.Interface.Properties.Catalogue.Khead.Head Head
        {
            get;
            private set;
        } 
    }
}
