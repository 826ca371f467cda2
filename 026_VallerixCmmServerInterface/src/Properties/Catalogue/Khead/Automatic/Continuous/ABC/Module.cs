/*
 * Module holding an ABC head parented to this module's ID. The head's RefreshJoints is subscribed
 * to JointsUpdated, so joint values are re-sent when it fires.
 */
namespace Vallerix.Cmm.Server.Interface.Properties.Catalogue.Khead.Automatic.Continuous.ABC
{
    public class Module : Kmodule.Module, IKhead
    {
        public Module() :this(null, null)
        {
            
        }
        public Module(string name, string parent, params string[] joints)
            : base(name, parent, joints)
        {
            this.Head = new Head.Head(ID);
            JointsUpdated += this.Head.RefreshJoints;
        }

        public Khead.Head Head { get; private set; }
    }
}
