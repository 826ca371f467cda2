/*
 * Holds two integer gain readings and exposes their ratio.
 */
namespace Meltazo.Calibration.Devices.XM
{
    public class XM60Gains
    {
        public int GainA { get; set; }

        public int GainB { get; set; }

        public double GainRatio
        {
            get
            {
                // Casting both to double avoids integer division: GainB 3 over GainA 2 gives 1.5,
                // and GainA 0 gives infinity or NaN rather than an exception.
                return (double)this.GainB / (double)this.GainA;
            }
        }
    }
}
