/*
 * Exposes an XL laser unit's identity and calibration data, its connection state with a change
 * event, and live values such as signal strength, latest reading, vacuum wavelength and sample
 * rate. StartStreaming, which takes a ChannelFilter, and StopStreaming start and stop the data
 * flow. TriggerAsync waits on an ITrigger that tests each LaserFrame, can be cancelled through its
 * token, and returns a double.
 */
using System;
using System.Threading;
using System.Threading.Tasks;
using Meltazo.Calibration.Laser;
using Meltazo.IO.ChannelFilters;

namespace Meltazo.Calibration.Devices.XL
{
    public interface IXLDevice
    {
        // Device Information

        string SerialNumber { get; }

        string Manufacturer { get; }

        string Model { get; }

        Version DeviceRelease { get; }

        Version FpgaVersion { get; }

        Version PcbVersion { get; }

        Version FirmwareVersion { get; }

        // Calibration

        DateTime CalibrationDate { get; }

        string CalibrationOrg { get; }

        string CertificateNumber { get; }

        // Operations

        event EventHandler<ConnectionStatusChangedEventArgs> ConnectionStatusChanged;

        void ClearErrors();

        void StartStreaming(ChannelFilter filter);

        void StopStreaming();

        // Properties

        ConnectionStatus ConnectionStatus { get; }

        LaserErrorStatus LaserErrorStatus { get; }

        int SignalStrength { get; }

        double LatestReading { get; }

        double VacuumLambda { get; }

        double SampleRate { get; }

        // Trigger

        Task<double> TriggerAsync(ITrigger trigger, CancellationToken token);
    }
}
