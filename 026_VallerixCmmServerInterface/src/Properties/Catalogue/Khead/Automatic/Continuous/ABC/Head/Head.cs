/*
 * Head with joint parameters A, B and C created under the same parent. RefreshJoints reassigns
 * each Act to itself, which runs the ParamNumberJoint setter and writes the clamped value into the
 * bound joint's Theta.
 */
namespace Vallerix.Cmm.Server.Interface.Properties.Catalogue.Khead.Automatic.Continuous.ABC.Head
{
    public class Head : Khead.Head
    {
        public Head(string parent) :base(parent)
        {
            this.A = new Khead.A(parent);
            this.B = new Khead.B(parent);
            this.C = new Khead.C(parent);
        }

        public Khead.A A { get; private set; }
        public Khead.B B { get; private set; }
        public Khead.C C { get; private set; }

        public override void RefreshJoints()
        {
            this.A.Act = this.A.Act;
            this.B.Act = this.B.Act;
            this.C.Act = this.C.Act;
        }
    }
}
