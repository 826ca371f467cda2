using System;
using System.Collections.Generic;
using System.Threading;
using System.Threading.Tasks;

namespace Meltazo.Calibration.Devices.XM
{
    /// <summary>
    /// Defines the interface for proxies that provide access to an XM device.
    /// </summary>
    public interface IXM60Proxy
    {
        // Device Info

        /// <summary>
        /// Get the sampling rate of fast sensor messages.
        /// Consumers that trust this rate should still confirm the rate of incoming messages
        /// to guard against unexpected device firmware changes or other catastrophic hardware failures.
        /// </summary>
        double SampleRate { get; }

        /// <summary>
        /// Get the device path used to connect to this proxy.
        /// </summary>
        string Path { get; }

        /// <summary>
        /// Configure the proxy for use. The consumer must not use the proxy until this method has returned.
        /// </summary>
        void Initialize();

        /// <summary>
        /// Free underlying resources.
        /// </summary>
        void Close();

        /// <summary>
        /// Get the device protocol supported by the controller;
        /// Originally XM-60 controller supported protocol version 0, hence this proxy can only support controllers that report a protocol of at least 1.
        /// </summary>
        int DeviceProtocol { get; }

        /// <summary>
        /// Enable streaming of data from the Controller to the host.
        /// </summary>
        Task StartLaunchStreamAsync(CancellationToken token);

        /// <summary>
        /// Read the next buffer of <paramref name="count"/> data points or until cancellation.
        /// </summary>
        Task<int> ReadLaunchStreamAsync(LaunchPacket[] buffer, int offset, int count);

        /// <summary>
        /// Enable streaming of data from the Receiver to the host.
        /// </summary>
        Task StartReceiverStreamAsync(CancellationToken token);

        /// <summary>
        /// Enable streaming of selected data from the Receiver to the host.
        /// </summary>
        Task StartReceiverStreamingAsync(bool laser1Sampled, bool laser2Sampled, bool blankingPulseSampled, CancellationToken token);

        /// <summary>
        /// Returns the number of packets written to buffer, starting at offset.
        /// </summary>
        Task<int> ReadReceiverStreamAsync(ReceiverPacket[] buffer, int offset, int count);

        string ReadReceiverBluetoothAddress();

        string ReadReceiverSerialNumber();

        // Laser Commands

        IReadOnlyList<double> ReadWavelengths();

        void ClearErrors();

        void Synchronize();

        void SetServoLevel(int value);

        void SetServoStep(int value);

        void SetDiodeMode(DiodeSelection diode, ModulationSelection modulation, bool disableBlankingPulse);

        /// <summary>
        /// Extended overload that also covers the diode swap, roll simulator and tracker options.
        /// </summary>
        void SetDiodeMode(DiodeSelection diode, ModulationSelection modulation, bool disableBlankingPulse, bool swapDiode, bool enableRollSimulator, bool disableTracker);

        DiodeServoParameters ReadServoLevels();

        void SetGainA(int gain);

        void SetGainB(int gain);

        XM60Gains ReadGains();

        XM60Configuration ReadDeviceConfiguration();

        void ResetCounters();

        XM60ErrorInfo ReadLastError();

        void EnableTriggerOut();

        void DisableTriggerOut();

        InterferometerFilterConfiguration ReadFilterConfiguration();

        /// <summary>
        /// Changes the sample rate, so SampleRate may be out of date after this call.
        /// </summary>
        void SetFilterConfiguration(DecimationFactor factor, ExponentialFilterTap tap);

        // Device Info

        string ReadManufacturer();

        string ReadProduct();

        string ReadSerialNumber();

        DateTime ReadCalibrationDate();

        string ReadCalibrationOrganization();

        string ReadCertificateNumber();

        Version ReadDeviceRelease();

        VersionInfoDictionary ReadVersionInfo();

        VersionInfoDictionary ReadReceiverVersionInfo();

        TimeSpan ReadElapsedTime();

        int ReadEventCount();

        // Settings

        ReceiverFeatures ReadReceiverFeatures();

        void SetReceiverFeatures(ReceiverFeatures features);

        // Other

        void PowerOffReceiver();

        void PowerOnReceiver();
    }
}
