/*
 * Gives a joint-chain module a Manual.Continuous.ABC head with this module's ID as parent. The
 * head's RefreshJoints is subscribed to JointsUpdated, so each UpdateJoints call refreshes all
 * three members.
 */
using Vallerix.Cmm.Server.Interface.Properties.Catalogue.Khead;
using Vallerix.Cmm.Server.Interface.Properties.Catalogue.Kmodule;

namespace Vallerix.Cmm.Server.Interface.Properties.Catalogue.Khead.Manual.Continuous.ABC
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
            // The base constructor has run by this point, so ID is set.
            this.Head = new Vallerix.Cmm.Server.Interface.Properties.Catalogue.Khead.Manual.Continuous.ABC.Head.Head(this.ID);
            this.JointsUpdated += this.Head.RefreshJoints;
        }

        public Vallerix.Cmm.Server.Interface.Properties.Catalogue.Khead.Head Head
        {
            get;
            private set;
        } 
    }
}
