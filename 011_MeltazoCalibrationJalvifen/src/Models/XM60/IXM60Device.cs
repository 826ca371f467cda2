using System;
using System.Collections.Generic;
using System.Threading;
using System.Threading.Tasks;
using System.Diagnostics.CodeAnalysis;
using Meltazo.Calibration.Devices.XM;

namespace Meltazo.Calibration.Jalvifen.Models.XM60
{
    public interface IXM60Device
    {
        /// <summary>
        /// Array storing postprocessing functions or null
        /// </summary>
        Action<XM60Frame> PostProcess { get; set; }

        /// <summary>
        /// Perform any post setup configuration which is applicable to the device.
        /// </summary>
        void Initialize();

        /// <summary>
        /// Connection property changed event.
        /// </summary>
        event EventHandler<ConnectionStatusChangedEventArgs> ConnectionStatusChanged;
        /// <summary>
        /// Raised on a fatal device error. This is separate from ConnectionStatusChanged, so
        /// subscribe to both to catch every way the unit can stop delivering data.
        /// </summary>
        event EventHandler<XM60FatalErrorEventArgs> FatalErrorOccurred;

        /// <summary>
        /// Begins roll tuning process.
        /// </summary>
        /// <param name="token">Used to cancel the operation.</param>
        /// <returns>A task that represent the roll tuning procedure.</returns>
        Task PerformRollTuning(CancellationToken token);

        /// <summary>
        /// Restores the roll tuning parameters to the default state given at the time of last calibration.
        /// </summary>
        void RestoreDefaultRollTuningParameters();

        /// <summary>
        /// Determines whether roll tuning process is currently in-progress.
        /// </summary>
        bool IsRollTuning { get; }

        #region RawData

        /// <summary>
        /// Gets the connection status.
        /// </summary>
        ConnectionStatus ConnectionStatus { get; }

        /// <summary>
        /// Gets the serial number of the device.
        /// </summary>
        string SerialNumber { get; }

        /// <summary>
        /// Gets the launch status.
        /// </summary>
        LaunchStatus LaunchStatus { get; }


        /// <summary>
        /// Gets the reciever signal strength.
        /// </summary>
        int SignalStrength { get; }

        /// <summary>
        /// Gets the most recently reported distance as a percentage.
        /// </summary>
        double Distance { get; }

        /// <summary>
        /// Gets the yaw as a percentage.
        /// </summary>
        double Yaw { get; }

        /// <summary>
        /// Gets the pitch as a percentage.
        /// </summary>
        double Pitch { get; }

        /// <summary>
        /// Gets the status of the receiver.
        /// </summary>
        ReceiverStatus ReceiverStatus { get; }

        /// <summary>
        /// Gets the most recently reported x straightness. This value is unavailable
        /// when the device is in retroreflector mode.
        /// </summary>
        double StraightnessX { get; }

        /// <summary>
        /// Gets the most recently reported y straightness. This value is unavailable
        /// when the device is in retroreflector mode.
        /// </summary>
        double StraightnessY { get; }

        /// <summary>
        /// Gets the raw roll value reported by the device.
        /// </summary>
        double Roll { get; }

        /// <summary>
        /// Gets the raw straightness x value reported by the device.
        /// </summary>
        double RawStraightnessX { get; }

        /// <summary>
        /// Gets the raw straightness y value reported by the device.
        /// </summary>
        double RawStraightnessY { get; }

        /// <summary>
        /// Gets the raw roll value reported by the device.
        /// </summary>
        double RawRoll { get; }

        /// <summary>
        /// Gets the absolute calculated pitch.
        /// It is the calculated overall value of pitch, independent of the reciever rotation orientation.
        /// </summary>
        double AbsolutePitch { get; }

        /// <summary>
        /// Gets the absolute calculated yaw.
        /// It is the calculated overall value of yaw, independent of the reciever rotation orientation..
        /// </summary>
        double AbsoluteYaw { get; }

        /// <summary>
        /// Gets the light intensity.
        /// </summary>
        /// <value>
        /// The intensity.
        /// </value>
        double Intensity { get; }

        /// <summary>
        /// Gets a value indicating whether the XM60 feeds are aligned or not.
        /// </summary>
        /// <value>
        ///   <c>true</c> if aligned; otherwise, <c>false</c>.
        /// </value>
        bool Aligned { get; }

        /// <summary>
        /// Gets a value indicating whether the launch and receiver are synchronized.
        /// </summary>
        /// <value>
        /// <c>true</c> if synchronized; otherwise, <c>false</c>.
        /// </value>
        bool IsSynchronized { get; }

        /// <summary>
        /// Gets the battery level of the device.
        /// </summary>
        /// <value>
        /// The battery level.
        /// </value>
        double BatteryLevel { get; }

        /// <summary>
        /// Accept the changes.
        /// </summary>
        void Datum();

        #endregion

        /// <summary>
        /// Gets the sample rate of the XM60 device.
        /// </summary>
        double SampleRate { get; }

        /// <summary>
        /// Gets or sets XM60's MaterialExpansionFactor.
        /// </summary>
        double MaterialExpansionFactor { get; set; }

        /// <summary>
        /// Gets or sets XM60's Lambdas.
        /// </summary>
        XM60Lambdas Lambdas { get; set; }

        /// <summary>
        /// Gets XM60's VacuumWavelengths.
        /// </summary>
        IReadOnlyList<double> VacuumWavelengths { get; }

        /// <summary>
        /// Gets or sets XM60's averaging period.
        /// </summary>
        double AveragingPeriod { get; set; }

        /// <summary>
        /// Version information reported by XM60 receiver's scm.
        /// </summary>
        Version FpgaVersion { get; }

        /// <summary>
        /// Version information reported by XM60 receiver's pcb.
        /// </summary>
        Version PcbVersion { get; }

        /// <summary>
        /// Version information reported by XM60 receiver's firmware configuration.
        /// </summary>
        Version FirmwareVersion { get; }

        /// <summary>
        /// Version information reported by XM60 receiver's processor fpga configuration.
        /// </summary>
        Version ProcessorFpgaVersion { get; }

        /// <summary>
        /// Version information reported by XM60 Launch's pcb.
        /// </summary>
        Version DiodePcbVersion { get; }

        /// <summary>
        /// Version information reported by XM60 Launch's Fpga.
        /// </summary>
        Version DiodeFpgaVersion { get; }

        /// <summary>
        /// Product version - release version, all components of which are the same.
        /// </summary>
        Version DeviceRelease { get; }

        /// <summary>
        /// XM60 calibration certificate number.
        /// </summary>
        string CertificateNumber { get; }

        /// <summary>
        /// XM60 Calibration date.
        /// </summary>
        DateTime CalibrationDate { get; }

        /// <summary>
        /// XM60 Calibration Org.
        /// </summary>
        string CalibrationOrg { get; }

        /// <summary>
        /// XM60 Launch Temperature. Unit is Celsius.
        /// </summary>
        double LaunchTemperature { get; }

        /// <summary>
        /// XM60 Receiver Temperature. Unit is Celsius.
        /// </summary>
        double ReceiverTemperature { get; }

        /// <summary>
        /// Calculate the ambient light level using values of light sensors from the next 5 seconds of data.
        /// </summary>
        /// <param name="token">Token to cancel the triggering task.</param>

        Task MonitorAmbientLight(CancellationToken token);
        /// <summary>
        /// Calculate the ambient light level using values of light sensors from the next 5 seconds of data.
        /// </summary>
        /// <returns> Gradient value</returns>
        double CalculateAmbientLightLevel();
    }
}
