/*
 * Holds an orientation as three three-component vectors, each starting at (0, 0, 0).
 * Module.Calculate fills them from the last joint's axes.
 */
using Vallerix.Math;

namespace Vallerix.Cmm.Server.Interface.Properties.Catalogue.Kbase.Alignment
{
    /// <summary>
    /// Each setter stores the array reference it is given, without copying it or checking its
    /// length. A caller that later edits its own array also changes this alignment.
    /// </summary>
    public class Alignment : Property
    {
        private double[] _primary = new double[] { 0, 0, 0 };
        public double[] Primary
        {
            get
            {
                return this._primary;
            }
            set
            {
                this._primary = value;
            }
        }

        private double[] _secondary = new double[] { 0, 0, 0 };
        public double[] Secondary
        {
            get
            {
                return this._secondary;
            }
            set
            {
                this._secondary = value;
            }
        }

        private double[] _tertiary = new double[] { 0, 0, 0 };
        public double[] Tertiary
        {
            get
            {
                return this._tertiary;
            }
            set
            {
                this._tertiary = value;
            }
        }

        public Alignment() : base()
        {

        }
    }
}
