/*
 * Head with joint parameters A and B sharing one parent. RefreshJoints reassigns each Act to
 * itself, so its setter re-sends the clamped value to the bound joint.
 */
namespace Vallerix.Cmm.Server.Interface.Properties.Catalogue.Khead.Automatic.Continuous.AB.Head
{
    public class Head : Khead.Head
    {
        public Head(string parent) :base(parent)
        {
            this.A = new Khead.A(parent);
            this.B = new Khead.B(parent);
        }

        public Khead.A A { get; private set; }
        public Khead.B B { get; private set; }

        public override void RefreshJoints()
        {
            this.A.Act = this.A.Act;
            this.B.Act = this.B.Act;
        }
    }
}
