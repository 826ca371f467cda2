/*
 * Gives a joint-chain module a Manual.Indexable.ABC head whose parent is this module's ID.
 * RefreshJoints is subscribed to JointsUpdated, so each UpdateJoints call refreshes all three head
 * members.
 */
using Vallerix.Cmm.Server.Interface.Properties.Catalogue.Khead;
using Vallerix.Cmm.Server.Interface.Properties.Catalogue.Kmodule;

namespace Vallerix.Cmm.Server.Interface.Properties.Catalogue.Khead.Manual.Indexable.ABC
{
    public class Module : Kmodule.Module, IKhead
    {
        /// <summary>
        /// Chains with a null name and parent and an empty joints array.
        /// </summary>
        public Module()
            : this(null, null)
        {

        }

        public Module(string name, string parent, params string[] joints)
            : base(name, parent, joints)
        {
            this.Head = new Vallerix.Cmm.Server.Interface.Properties.Catalogue.Khead.Manual.Indexable.ABC.Head.Head(this.ID);
            this.JointsUpdated += this.Head.RefreshJoints;
        }

        public Vallerix.Cmm.Server.Interface.Properties.Catalogue.Khead.Head Head
        {
            get;
            private set;
        } 
    }
}
