/*
 * Unpacks a packed Euler order code into the three axis indices and the parity, repetition and
 * rotation-type flags that EulerAngle reads. Bit 0 holds the rotation type, bit 1 repetition, bit
 * 2 parity, and the bits above hold the first axis. The four-argument constructor packs its parts
 * in the same layout.
 */
namespace Vallerix.Geometry
{
    public class EulerOrder
    {
        private EulerOrders _order;
        private int _i;
        private int _j;
        private int _k;
        private int _h;
        private int _n;
        private int _a;
        private int _r;
        /// <summary>
        /// EulSafe maps a two-bit axis field onto 0 to 2, with 3 folding back to 0. EulNext gives
        /// each axis's cyclic successor, and its fourth entry keeps indices up to 3 in range.
        /// </summary>
        private int[] EulSafe = new int[] { 0, 1, 2, 0 };
        private int[] EulNext = new int[] { 1, 2, 0, 1 };
        public EulerOrder(EulerOrders order)
        {
            _order = order;
            GetOrderComponents();
        }

        public EulerOrder(Axis i, AxisPermutationParity n, AxisRepetition a, RotationType r)
        {
            _order = (EulerOrders)(((((((int)i << 1) + (int)n) << 1) + (int)a) << 1) + (int)r);
            GetOrderComponents();
        }
        public Axis I
        {
            get
            {
                return (Axis)_i;
            }
        }
        public Axis J
        {
            get
            {
                return (Axis)_j;
            }
        }
        public Axis K
        {
            get
            {
                return (Axis)_k;
            }
        }
        public Axis H
        {
            get
            {
                return (Axis)_h;
            }
        }
        
        public AxisPermutationParity N
        {
            get
            {
                return (AxisPermutationParity)_n;
            }
        }
        public AxisRepetition A
        {
            get
            {
                return (AxisRepetition)_a;
            }
        }
        public RotationType R
        {
            get
            {
                return (RotationType)_r;
            }
        }
        /// <summary>
        /// The order's name, e.g. XYZs.
        /// </summary>
        public override string ToString()
        {
            return _order.ToString();
        }
        private void GetOrderComponents()
        {
            int n = (int)_order;
            _r = n & 1; // r
            n = n >> 1;
            _a = n & 1; // a
            n = n >> 1;
            _n = n & 1; // n
            n = n >> 1;
            _i = EulSafe[n & 3];
            // Parity picks the direction round the cycle: for i = 0, even parity gives j = 1 and k
            // = 2, while odd parity gives j = 2 and k = 1.
            _j = EulNext[_i + _n];
            _k = EulNext[_i + 1 - _n];
            _h = _a == 1 ? _k : _i;
        }
    }
}
