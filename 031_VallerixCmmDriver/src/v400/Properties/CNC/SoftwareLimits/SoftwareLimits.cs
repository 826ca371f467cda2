/*
 * Groups the positive and negative software limit readers under one node. Both are built once in
 * the constructor from the same cmc, so both sides read one shared device object and every get
 * returns the same instance.
 */
using Vallerix.Cmm.Driver.Devices;

namespace Vallerix.Cmm.Driver.v400.Properties.CNC.SoftwareLimits
{
    class SoftwareLimits : Property
    {
        private Positive.Positive _positive;

        private Negative.Negative _negative;

        public SoftwareLimits(Vallerix.Cmm.Driver.Devices.Cmc cmc) : base (cmc) {
            _positive = new Positive.Positive(cmc);
            _negative = new Negative.Negative(cmc);
        }

        public Positive.Positive Positive {
            get { return _positive; }
        }

        public Negative.Negative Negative {
            get { return _negative; }
        }
    }
}
