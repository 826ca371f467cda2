using System;
using System.Collections.Generic;
using System.Threading;
using System.Threading.Tasks;
using Meltazo.Calibration.Jalvifen.Infrastructure;
using Meltazo.Calibration.Jalvifen.Models;

namespace Meltazo.Calibration.Jalvifen.Api
{
    /// <summary>
    /// Defines an interface for a laser measurement system.
    /// </summary>
    public interface ILaserSystem : IMultiDeviceInfoProvider
    {
        /// <summary>
        /// Gets the connection status.
        /// </summary>
        ConnectionStatus ConnectionStatus { get; }

        /// <summary>
        /// Gets the serial number of the device.
        /// </summary>
        string SerialNumber { get; }

        /// <summary>
        /// Connection property changed event.
        /// </summary>
        event EventHandler<ConnectionStatusChangedEventArgs> ConnectionStatusChanged;

        /// <summary>
        /// Event raised when the latest reading is updated.
        /// </summary>
        event EventHandler LatestReadingUpdated;

        /// <summary>
        /// Gets a value indicating whether the latest reading is valid.
        /// </summary>
        bool IsLatestReadingValid { get; }

        /// <summary>
        /// Gets a value indicating whether the system is ready.
        /// </summary>
        bool IsReady { get; }

        /// <summary>
        /// Event raised when low accuracy occurs.
        /// </summary>
        event EventHandler<WarningEventArgs> LowAccuracyOccurred;

        /// <summary>
        /// Gets or sets the coefficient of thermal expansion.
        /// </summary>
        double CoefficientOfThermalExpansion { get; set; }

        /// <summary>
        /// Gets the signal strength.
        /// </summary>
        int SignalStrength { get; }

        /// <summary>
        /// Gets the latest reading.
        /// </summary>
        double LatestReading { get; }

        /// <summary>
        /// Datums the system.
        /// </summary>
        void Datum();

        /// <summary>
        /// Gets a value indicating whether the system is datumed.
        /// </summary>
        bool IsDatumed { get; }

        /// <summary>
        /// Toggles the sign of the readings.
        /// </summary>
        void ToggleSign();

        /// <summary>
        /// Gets the measurement mode.
        /// </summary>
        MeasurementMode MeasurementMode { get; }

        /// <summary>
        /// Changes the measurement mode.
        /// </summary>
        /// <param name="mode">The new measurement mode.</param>
        void ChangeMeasurementMode(MeasurementMode mode);

        /// <summary>
        /// Gets the supported measurement modes.
        /// </summary>
        IEnumerable<MeasurementMode> SupportedMeasurementModes { get; }

        /// <summary>
        /// Gets or sets the averaging period.
        /// </summary>
        double AveragingPeriod { get; set; }

        /// <summary>
        /// Event raised when the channels are updated.
        /// </summary>
        event EventHandler ChannelsUpdated;

        /// <summary>
        /// Event raised when the selected channels are updated.
        /// </summary>
        event EventHandler SelectedChannelsUpdated;

        /// <summary>
        /// Applies a preset.
        /// </summary>
        /// <param name="preset">The preset value.</param>
        void ApplyPreset(double preset);

        /// <summary>
        /// Adjusts the preset.
        /// </summary>
        /// <param name="presetDelta">The change of the preset.</param>
        void AdjustPreset(double presetDelta);

        /// <summary>
        /// Detects an overrun past the target.
        /// </summary>
        /// <param name="target">The target.</param>
        /// <param name="overrun">The overrun.</param>
        /// <param name="direction">The approach direction.</param>
        /// <param name="token">Used to cancel the operation.</param>
        /// <returns>An awaitable Task</returns>
        Task DetectOverrunAsync(double target, double overrun, ApproachDirectionKind direction, CancellationToken token);

        /// <summary>
        /// Gets the connected sensors.
        /// </summary>
        IList<string> ConnectedSensors { get; }

        /// <summary>
        /// Gets or sets the primary channel.
        /// </summary>
        ChannelInformation PrimaryChannel { get; set; }

        /// <summary>
        /// Gets the selected channels.
        /// </summary>
        IEnumerable<ChannelInformation> SelectedChannels { get; }

        /// <summary>
        /// Gets the available channels.
        /// </summary>
        IEnumerable<ChannelInformation> AvailableChannels { get; }

        /// <summary>
        /// Updates the selected channels.
        /// </summary>
        /// <param name="channelNames">The names of the channels to select.</param>
        void UpdateSelectedChannels(IEnumerable<string> channelNames);

        /// <summary>
        /// Handles a change of the axis.
        /// </summary>
        /// <param name="axis">The axis name.</param>
        void HandleAxisChanged(string axis);
    }
}
