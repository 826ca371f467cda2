/*
 * Holds A, B and C members, all built with the same parent ID, and a Step value starting at 0. It
 * implements IKheadAB as well as IKheadABC, so it can be passed wherever either interface is
 * required.
 */
using Vallerix.Cmm.Server.Interface.Properties.Catalogue.Khead;

namespace Vallerix.Cmm.Server.Interface.Properties.Catalogue.Khead.Automatic.Indexable.ABC.Head
{
    public class Head : Vallerix.Cmm.Server.Interface.Properties.Catalogue.Khead.Head, IKheadABC, IKheadAB
    {
        public Head(string parent)
            : base(parent)
        {
            this.A = new Vallerix.Cmm.Server.Interface.Properties.Catalogue.Khead.A(parent);
            this.B = new Vallerix.Cmm.Server.Interface.Properties.Catalogue.Khead.B(parent);
            this.C = new Vallerix.Cmm.Server.Interface.Properties.Catalogue.Khead.C(parent);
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
        public Vallerix.Cmm.Server.Interface.Properties.Catalogue.Khead.C C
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
            // Each self-assignment re-runs that member's Act setter with its current value, in the
            // order A, B, C, so later setters see any effect of the earlier ones.
            this.A.Act = this.A.Act;
            this.B.Act = this.B.Act;
            this.C.Act = this.C.Act;
        }
    }
}
