/*
 * Module that also carries a stylus, created once in the constructor and exposed read-only. Name,
 * parent and joints go to the base module.
 */
namespace Vallerix.Cmm.Server.Interface.Properties.Catalogue.Kstylus
{
    public class Module : Kmodule.Module, IKstylus
    {
        public Module() :this(null, null)
        {

        }
        public Module(string name, string parent, params string[] joints) : base(name, parent, joints)
        {
            Stylus = new Stylus.Stylus();
        }

        public Stylus.Stylus Stylus { get; private set; }
    }
}
