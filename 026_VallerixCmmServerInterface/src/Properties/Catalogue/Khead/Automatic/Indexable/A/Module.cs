/*
 * Gives a joint-chain module an Automatic.Indexable.A head, whose parent is this module's ID.
 * Subscribing RefreshJoints to JointsUpdated makes each UpdateJoints call refresh the head.
 */
using Vallerix.Cmm.Server.Interface.Properties.Catalogue.Khead;
using Vallerix.Cmm.Server.Interface.Properties.Catalogue.Kmodule;

namespace Vallerix.Cmm.Server.Interface.Properties.Catalogue.Khead.Automatic.Indexable.A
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
            // Head must exist before the subscription on the next line is made.
            this.Head = new Vallerix.Cmm.Server.Interface.Properties.Catalogue.Khead.Automatic.Indexable.A.Head.Head(this.ID);
            this.JointsUpdated += this.Head.RefreshJoints;
        }

        public Vallerix.Cmm.Server.Interface.Properties.Catalogue.Khead.Head Head
        {
            get;
            private set;
        } 
    }
}
