namespace Meltazo.Calibration.Jalvifen.Models.TestRunner
{
    /// <summary>
    /// Defines an interface for a factory capable of creating ITestRunner instance.
    /// </summary>
    public interface ITestRunnerFactory
    {
        /// <summary>
        /// Creates an ITestRunner for the active device.
        /// </summary>
        /// <param name="triggerMode">Set the ITestRunner instance trigger mode.</param>
        /// <returns>The ITestRunner.</returns>
        ITestRunner Create(string triggerMode);
    }
}
