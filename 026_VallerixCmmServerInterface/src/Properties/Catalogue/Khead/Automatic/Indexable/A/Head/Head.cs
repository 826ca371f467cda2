/*
 * Holds one A member, created under the given parent, and a settable Step that starts at 0 and has
 * no range check. RefreshJoints re-assigns A.Act to itself, so its setter runs again with the
 * unchanged value.
 */
using Vallerix.Cmm.Server.Interface.Properties.Catalogue.Khead;

namespace Vallerix.Cmm.Server.Interface.Properties.Catalogue.Khead.Automatic.Indexable.A.Head
{
    public class Head : Vallerix.Cmm.Server.Interface.Properties.Catalogue.Khead.Head, IKheadA
    {
        public Head(string parent)
            : base(parent)
        {
            this.A = new Vallerix.Cmm.Server.Interface.Properties.Catalogue.Khead.A(parent);
        }

        public Vallerix.Cmm.Server.Interface.Properties.Catalogue.Khead.A A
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
            this.A.Act = this.A.Act;
        }
    }
}
