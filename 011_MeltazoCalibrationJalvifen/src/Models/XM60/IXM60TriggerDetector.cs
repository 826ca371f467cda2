using System.Threading;
using System.Threading.Tasks;

namespace Meltazo.Calibration.Jalvifen.Models.XM60
{
    /// <summary>
    /// Interface for XM60 trigger detectors.
    /// </summary>
    internal interface IXM60TriggerDetector
    {
        /// <summary>
        /// Process given XM60 readings.
        /// </summary>
        /// <param name="reading">XM60 device readings.</param>
        void Process(XM60Reading reading);

        /// <summary>
        /// Invokes its trigger asynchronously arming it with the given values and providing support for cancellation. 
        /// </summary>
        /// <param name="trigger">Trigger to invoke.</param>
        /// <param name="token">Token to cancel the triggering task.</param>
        /// <returns>A task representing triggering the XM60.</returns>
        Task<XM60Reading> TriggerAsync(IXM60Trigger trigger, CancellationToken token);

        /// <summary>
        /// Notifies the trigger detector that the underlying device has been detached.
        /// </summary>
        void NotifyXM60Detached();
    }
}
