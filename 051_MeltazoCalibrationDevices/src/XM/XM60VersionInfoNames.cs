using System;
using System.Linq;

namespace Meltazo.Calibration.Devices.XM
{
    /// <summary>
    /// Version info names for XM60.
    /// </summary>
    public sealed class XM60VersionInfoNames : VersionInfoNames
    {
        /// <summary>
        /// The name for the FPGA on processor board.
        /// </summary>
        public const string ProcessorFpga = "ProcessorFpga";
        /// <summary>
        /// The name for the diode PCB.
        /// </summary>
        public const string DiodePcb = "DiodePcb";
        /// <summary>
        /// The name for the FPGA on the diode board.
        /// </summary>
        public const string DiodeFpga = "DiodeFpga";

        /// <summary>
        /// Prevents a default instance of the <see cref="XM60VersionInfoNames"/> class from being created.
        /// </summary>
        XM60VersionInfoNames()
            : base()
        {
        }
    }
}
