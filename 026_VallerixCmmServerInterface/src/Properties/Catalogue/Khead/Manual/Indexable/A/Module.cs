/*
 * Gives a joint-chain module a Manual.Indexable.A head, parented to this module's ID. Subscribing
 * its RefreshJoints to JointsUpdated makes each UpdateJoints call refresh the head.
 */
using Vallerix.Cmm.Server.Interface.Properties.Catalogue.Khead;
using Vallerix.Cmm.Server.Interface.Properties.Catalogue.Kmodule;

namespace Vallerix.Cmm.Server.Interface.Properties.Catalogue.Khead.Manual.Indexable.A
{
    public class Module : Kmodule.Module, IKhead
    {
        /// <summary>
        /// With no arguments, the name and parent are null and no joints are cloned.
        /// </summary>
        public Module()
            : this(null, null)
        {

        }

        public Module(string name, string parent, params string[] joints)
            : base(name, parent, joints)
        {
            this.Head = new Vallerix.Cmm.Server.Interface.Properties.Catalogue.Khead.Manual.Indexable.A.Head.Head(this.ID);
            this.JointsUpdated += this.Head.RefreshJoints;
        }

        public Vallerix.Cmm.Server.Interface.Properties.Catalogue.Khead.Head Head
        {
            get;
            private set;
        } 
    }
}
