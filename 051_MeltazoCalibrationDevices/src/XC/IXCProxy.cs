using System;
using System.Threading.Tasks;
using Meltazo.IO.Usb;

namespace Meltazo.Calibration.Devices.XC
{
    /// <summary>
    /// Low-level access to one XC unit; Initialize must run before any of the reads.
    /// </summary>
    public interface IXCProxy
    {
        /// <summary>
        /// Get a Task that can be awaited for notification of sensor updates.
        /// </summary>
        Task<XCPortNumber> AwaitNotification();

        /// <summary>
        /// Opens the unit at the given path through the supplied pipe factory.
        /// </summary>
        void Initialize(BasePipeFactory factory, string path);

        void Close();

        RcuSensorUpdate ReadAirPressure();

        RcuSensorUpdate ReadAirTemperature();

        HumiditySensorUpdate ReadLocalHumidity();

        RcuSensorUpdate ReadMaterialTemperature1();

        RcuSensorUpdate ReadMaterialTemperature2();

        RcuSensorUpdate ReadMaterialTemperature3();

        string Path { get; }

        /// <summary>
        /// Unknown (0) means the product id matched neither XC30 nor XC80.
        /// </summary>
        XCProductId ProductId { get; }

        string ReadSerialNumber();

        /// <summary>
        /// Perform a string descriptor read.
        /// </summary>
        string ReadManufacturer();

        /// <summary>
        /// Perform a string descriptor read.
        /// </summary>
        string ReadProduct();

        /// <summary>
        /// Read the KindAndRelease version info part data.
        /// </summary>
        Version ReadDeviceRelease();

        Version ReadFpgaVersion();

        Version ReadPcbVersion();

        Version ReadFirmwareVersion();

        /// <summary>
        /// The date is held as a string descriptor (index 4 in XCStringDescriptorIndex) and read
        /// back as a DateTime.
        /// </summary>
        DateTime ReadCalibrationDate();

        string ReadCalibrationOrganization();

        string ReadCertificateNumber();
    }
}
