namespace Vallerix.Cmm.Server.Interface.Properties.Catalogue.Khead.Automatic.Continuous.AB.Head
{
    public class Head : Catalogue.Khead.Head
    {
        public Head(string parent) :base(parent)
        {
            this.A = new A(parent);
            this.B = new B(parent);
        }

        public A A { get; private set; }
        public B B { get; private set; }

        public override void RefreshJoints()
        {
            // Self-assignment is deliberate: the Act setter writes the clamped value into the
            // joint's Theta.
            this.A.Act = this.A.Act;
            this.B.Act = this.B.Act;
        }
    }
}
