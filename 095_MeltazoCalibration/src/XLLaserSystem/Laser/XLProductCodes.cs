using System;

namespace Meltazo.Calibration.XLLaserSystem.Laser
{
    /// <summary>
    /// XL-80 product codes
    /// </summary>
    public class XLProductCodes
    {
        /// <summary>
        /// Identifier indicating to match against any USB product ID
        /// </summary>
        public const short IdAnyProduct = -1;

        /// <summary>
        /// XL-80 product ID
        /// </summary>
        public const Int16 IdXL80Product = 18;

        /// <summary>
        /// XL-30 product ID
        /// </summary>
        public const Int16 IdXL30Product = 27;

        /// <summary>
        /// RSU-10 product ID
        /// </summary>
        public const Int16 IdRSU10Product = 29;

        /// <summary>
        /// Meltazo vendor ID
        /// </summary>
        public const Int16 IdMeltazoVendor = 2103;

        /// <summary>
        /// XL-80 product GUID
        /// </summary>
        public static readonly Guid XL80Guid = new Guid(
          0x3f186202, 0xafae, 0x41b5, 0xb2, 0x00, 0x40, 0x93, 0x78, 0x94, 0x85, 0x20
        );

        /// <summary>
        /// XL-30 product GUID
        /// </summary>
        public static readonly Guid XL30Guid = new Guid(
            0xEB7DEC5F, 0x5233, 0x4241, 0x99, 0x91, 0x66,
            0xC0, 0x07, 0xE2, 0x9F, 0x01);
    }
}
