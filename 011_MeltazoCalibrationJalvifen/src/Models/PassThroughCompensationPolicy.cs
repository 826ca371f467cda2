namespace Meltazo.Calibration.Jalvifen.Models
{
    /// <summary>
    /// This compensation policy returns the input compensation value unchanged.
    /// </summary>
    public class PassThroughCompensationPolicy : ICompensationPolicy
    {
        public PassThroughCompensationPolicy()
        {
        }

        public double ApplyPolicy( double input )
        {
            return input;
        }
    }
}
