using System;
using System.Linq;

namespace Meltazo.Calibration
{
    /// <summary>
    /// Strings that represent the names of versions returned by a device.
    /// </summary>
    /// <remarks>
    /// This class serves as a list of strings that most devices use. However, users should not assume that all devices
    /// support all versions, or that a device will only return versions indicated here.
    /// </remarks>
    /// <seealso cref="VersionInfoDictionary"/>
    public class VersionInfoNames
    {
        /// <summary>
        /// Version of the PCB Laser's FPGA.
        /// </summary>
        public const string Fpga = "Fpga";

        /// <summary>
        /// Version of the Laser's Firmware.
        /// </summary>
        public const string Firmware = "Firmware";

        /// <summary>
        /// Version of the PCB.
        /// </summary>
        public const string Pcb = "Pcb";

        /// <summary>
        /// Version of the device software release that is currently loaded.
        /// </summary>
        public const string DeviceRelease = "DeviceRelease";

        /// <summary>
        /// Prevents a default instance of the <see cref="VersionInfoNames"/> class from being created.
        /// </summary>
        protected VersionInfoNames()
        {
        }
    }
}
