/*
 * Chooses an XL80 runner by trigger mode. Exactly "TimeBased" yields the time-triggered runner,
 * and any other value, null included, yields the standard runner; all runners share the laser
 * given here.
 */
namespace Meltazo.Calibration.Jalvifen.Models.TestRunner
{
    using Jalvifen.Api;

    /// <summary>
    /// Factory type for creating XL80 test runners
    /// </summary>
    public class XL80TestRunnerFactory : ITestRunnerFactory
    {
        readonly IXLLaserSystem m_laser;

        public XL80TestRunnerFactory(IXLLaserSystem laser)
        {
            Guard.ArgumentNotNull(laser, "laser");

            m_laser = laser;
        }

        /// <inheritdoc/>
        public ITestRunner Create(string triggerMode)
        {
            if (triggerMode == "TimeBased")
            {
                return new XL80TimeTriggeredTestRunner(m_laser);
            }
            return new XL80TestRunner(m_laser);
        }
    }
}
