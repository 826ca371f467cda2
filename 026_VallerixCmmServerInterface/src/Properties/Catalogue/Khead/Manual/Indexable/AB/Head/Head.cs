/*
 * Holds A and B members built from the given parent ID. It has no Step and no head interface,
 * unlike the automatic indexable AB head.
 */
using Vallerix.Cmm.Server.Interface.Properties.Catalogue.Khead;

namespace Vallerix.Cmm.Server.Interface.Properties.Catalogue.Khead.Manual.Indexable.AB.Head
{
    public class Head : Vallerix.Cmm.Server.Interface.Properties.Catalogue.Khead.Head
    {
        public Head(string parent)
            : base(parent)
        {
            this.A = new Vallerix.Cmm.Server.Interface.Properties.Catalogue.Khead.A(parent);
            this.B = new Vallerix.Cmm.Server.Interface.Properties.Catalogue.Khead.B(parent);
        }

        public Vallerix.Cmm.Server.Interface.Properties.Catalogue.Khead.A A
        {
            get;
            private set;
        }
        public Vallerix.Cmm.Server.Interface.Properties.Catalogue.Khead.B B
        {
            get;
            private set;
        }

        public override void RefreshJoints()
        {
            // Each self-assignment re-runs the Act setter with the current value, A before B.
            this.A.Act = this.A.Act;
            this.B.Act = this.B.Act;
        }
    }
}
