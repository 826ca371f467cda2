/*
 * Gives a joint-chain module a Manual.Indexable.AB head that takes this module's ID as parent.
 * RefreshJoints is subscribed to JointsUpdated, so each UpdateJoints call refreshes the head.
 */
using Vallerix.Cmm.Server.Interface.Properties.Catalogue.Khead;
using Vallerix.Cmm.Server.Interface.Properties.Catalogue.Kmodule;

namespace Vallerix.Cmm.Server.Interface.Properties.Catalogue.Khead.Manual.Indexable.AB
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
            // Created after the base constructor, which has set ID.
            this.Head = new Vallerix.Cmm.Server.Interface.Properties.Catalogue.Khead.Manual.Indexable.AB.Head.Head(this.ID);
            this.JointsUpdated += this.Head.RefreshJoints;
        }

        public Vallerix.Cmm.Server.Interface.Properties.Catalogue.Khead.Head Head
        {
            get;
            private set;
        } 
    }
}
