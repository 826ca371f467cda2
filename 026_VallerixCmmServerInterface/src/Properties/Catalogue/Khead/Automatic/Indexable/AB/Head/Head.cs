/*
 * Holds A and B members, both created with the parent ID passed in, and a Step value that starts
 * at 0 and has no range check.
 */
using Vallerix.Cmm.Server.Interface.Properties.Catalogue.Khead;

namespace Vallerix.Cmm.Server.Interface.Properties.Catalogue.Khead.Automatic.Indexable.AB.Head
{
    public class Head : Vallerix.Cmm.Server.Interface.Properties.Catalogue.Khead.Head, IKheadAB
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

        public double Step
        {
            get;
            set;
        }

        public override void RefreshJoints()
        {
            // Assigning each Act to itself re-runs that member's setter with its current value. A
            // is refreshed before B, so any effect of A's setter is already in place when B's
            // runs.
            this.A.Act = this.A.Act;
            this.B.Act = this.B.Act;
        }
    }
}
