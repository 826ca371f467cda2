namespace Meltazo.Calibration.Jalvifen.Models
{
    /// <summary>
    /// Defines an interface for defining a compensation policy that is applied when trigger is detected; typically representing compensation of laser reading by the sensor deviations.
    /// </summary>
    public interface ICompensationPolicy
    {
        /// <summary>
        /// Applies the policy against the input value.
        /// </summary>
        /// <param name="input">The input to apply policy against.</param>
        /// <returns>The transformed value.</returns>
        double ApplyPolicy(double input);
    }
}
