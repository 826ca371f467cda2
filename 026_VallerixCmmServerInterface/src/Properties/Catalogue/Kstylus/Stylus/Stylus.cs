/*
 * Stylus descriptor that owns a single tip, created on construction.
 */
namespace Vallerix.Cmm.Server.Interface.Properties.Catalogue.Kstylus.Stylus
{
    public class Stylus : Property
    {
        public Stylus()
        {
            Tip = new Tip.Tip();
        }

        public Tip.Tip Tip { get; private set; }
    }
}
