/*
 * Holds one A member created with the parent ID and, unlike the indexable heads, no Step.
 * RefreshJoints assigns A.Act to itself so its setter runs again.
 */
using Vallerix.Cmm.Server.Interface.Properties.Catalogue.Khead;

namespace Vallerix.Cmm.Server.Interface.Properties.Catalogue.Khead.Manual.Continuous.A.Head
{
    public class Head : Vallerix.Cmm.Server.Interface.Properties.Catalogue.Khead.Head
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
        public override void RefreshJoints()
        {
            this.A.Act = this.A.Act;
        }
    }
}
