namespace Meltazo.Calibration.Jalvifen.Models
{
    /// <summary>
    /// This compensation policy ignores the input compensation value and returns a
    /// set value.  This is typically used when testing down for using dummy
    /// compenation values.
    /// </summary>
    public class FixedCompensationPolicy : ICompensationPolicy
    {
        public FixedCompensationPolicy()
        {
            this.FixedValue = 0.0;
        }

        public FixedCompensationPolicy( double value )
        {
            this.FixedValue = value;
        }

        public double FixedValue
        {
            get;
            set;
        }

        public double ApplyPolicy( double input )
        {
            return FixedValue;
        }
    }
}
