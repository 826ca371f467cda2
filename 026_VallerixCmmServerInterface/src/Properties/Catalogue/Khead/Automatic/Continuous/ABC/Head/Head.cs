namespace Vallerix.Cmm.Server.Interface.Properties.Catalogue.Khead.Automatic.Continuous.ABC.Head
{
    public class Head : Catalogue.Khead.Head
    {
        public Head(string parent) :base(parent)
        {
            this.A = new A(parent);
            this.B = new B(parent);
            this.C = new C(parent);
        }

        public A A { get; private set; }
        public B B { get; private set; }
        public C C { get; private set; }

        public override void RefreshJoints()
        {
            // Self-assignment runs the Act setter, which copies the clamped angle into each
            // joint's Theta.
            this.A.Act = this.A.Act;
            this.B.Act = this.B.Act;
            this.C.Act = this.C.Act;
        }
    }
}
