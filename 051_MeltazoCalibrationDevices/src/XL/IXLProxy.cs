using System;
using System.Threading;
using System.Threading.Tasks;

namespace Meltazo.Calibration.Devices.XL
{
    /// <summary>
    /// Defines the interface for proxies that provide access to an XL device.
    /// </summary>
    public interface IXLProxy
    {
        /// <summary>
        /// Get the device sample rate in Hz.
        /// </summary>
        double SampleRate { get; }

        /// <summary>
        /// Get the file system path used to connect to the device.
        /// </summary>
        string Path { get; }

        /// <summary>
        /// Configure the device for use. Throws an exception if the proxy cannot be configured.
        /// </summary>
        void Initialize();

        /// <summary>
        /// Release the interface; may be reacquired at a later time.
        /// </summary>
        void Close();

        /// <summary>
        /// Clear any error state on the device.
        /// </summary>
        void ClearErrors();

        // Device Information

        string ReadSerialNumber();

        /// <summary>
        /// The string descriptor reads are listed in the same order as the device properties.
        /// </summary>
        string ReadManufacturer();

        string ReadProduct();

        Version ReadDeviceRelease();

        Version ReadFpgaVersion();

        Version ReadPcbVersion();

        Version ReadFirmwareVersion();

        // Calibration

        DateTime ReadCalibrationDate();

        string ReadCalibrationOrganization();

        string ReadCertificateNumber();

        /// <summary>
        /// The vacuum wavelength is reported by the device itself.
        /// </summary>
        double ReadVacuumWavelength();

        // Streaming

        Task StartStreaming(CancellationToken token);

        /// <summary>
        /// Fills buffer from offset with up to count frames and returns how many it wrote, in the
        /// same way Stream.ReadAsync does.
        /// </summary>
        Task<int> ReadAsync(XLFrame[] buffer, int offset, int count);
    }
}
