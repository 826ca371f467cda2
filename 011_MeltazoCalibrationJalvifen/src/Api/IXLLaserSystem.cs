using System;
using System.Threading;
using System.Threading.Tasks;
using Meltazo.Calibration.Jalvifen.Models;
using Meltazo.Calibration.Laser;

namespace Meltazo.Calibration.Jalvifen.Api
{
    /// <summary>
    /// Defines an interface for an XL laser system.
    /// </summary>
    public interface IXLLaserSystem : ILaserSystem
    {
        /// <summary>
        /// Gets the manufacturer.
        /// </summary>
        string Manufacturer { get; }

        /// <summary>
        /// Gets the model.
        /// </summary>
        string Model { get; }

        /// <summary>
        /// Gets the device release.
        /// </summary>
        Version DeviceRelease { get; }

        /// <summary>
        /// Gets the firmware version.
        /// </summary>
        Version FirmwareVersion { get; }

        /// <summary>
        /// Gets the pcb version.
        /// </summary>
        Version PcbVersion { get; }

        /// <summary>
        /// Gets the fpga version.
        /// </summary>
        Version FpgaVersion { get; }

        /// <summary>
        /// Gets the calibration date.
        /// </summary>
        DateTime CalibrationDate { get; }

        /// <summary>
        /// Gets the calibration organisation.
        /// </summary>
        string CalibrationOrg { get; }

        /// <summary>
        /// Gets the calibration certificate number.
        /// </summary>
        string CertificateNumber { get; }

        /// <summary>
        /// Gets the laser error status.
        /// </summary>
        LaserErrorStatus LaserErrorStatus { get; }

        /// <summary>
        /// Clears the errors.
        /// </summary>
        void ClearErrors();

        /// <summary>
        /// Triggers a reading at the target.
        /// </summary>
        Task<LaserReading> TriggerAsync(double target, TriggerSettings settings);

        /// <summary>
        /// Triggers a reading at the target with cancellation and progress.
        /// </summary>
        Task<LaserReading> TriggerAsync(double target, TriggerSettings settings, CancellationToken token, IProgress<double> progress);

        /// <summary>
        /// Detects the sign convention of the axis.
        /// </summary>
        /// <param name="firstTarget">The first target.</param>
        /// <param name="threshold">The threshold.</param>
        /// <param name="token">Used to cancel the operation.</param>
        /// <returns>The detected sign.</returns>
        Task<int> DetectSignAsync(double firstTarget, double threshold, CancellationToken token);
    }
}
