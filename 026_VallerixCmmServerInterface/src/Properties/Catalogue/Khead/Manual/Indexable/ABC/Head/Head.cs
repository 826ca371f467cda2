/*
 * Holds A, B and C members and refreshes them by re-assigning each Act to itself. It carries no
 * Step and implements no head interface, unlike the automatic indexable ABC head.
 */
using Vallerix.Cmm.Server.Interface.Properties.Catalogue.Khead;

namespace Vallerix.Cmm.Server.Interface.Properties.Catalogue.Khead.Manual.Indexable.ABC.Head
{
    public class Head : Vallerix.Cmm.Server.Interface.Properties.Catalogue.Khead.Head
    {
        public Head(string parent)
            : base(parent)
        {
            this.A = new Vallerix.Cmm.Server.Interface.Properties.Catalogue.Khead.A(parent);
            // All three get the module ID as parent.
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

        public override void RefreshJoints()
        {
            // Each self-assignment runs that member's Act setter again with its present value,
            // strictly in the order A, B, C.
            this.A.Act = this.A.Act;
            this.B.Act = this.B.Act;
            this.C.Act = this.C.Act;
        }
    }
}
