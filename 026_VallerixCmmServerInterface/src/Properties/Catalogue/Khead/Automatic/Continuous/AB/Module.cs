/*
 * Module with an AB head whose joints use this module's ID as parent. The head's RefreshJoints is
 * subscribed to JointsUpdated, so joint angles are re-pushed whenever that event fires.
 */
namespace Vallerix.Cmm.Server.Interface.Properties.Catalogue.Khead.Automatic.Continuous.AB
{
    /// <summary>
    /// Automatic continuous AB head module
    /// </summary>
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
