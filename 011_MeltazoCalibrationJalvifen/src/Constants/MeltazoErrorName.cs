/*
 * Holds eighteen string constants, each equal to its own identifier. Each name is one of X, Y or
 * Z, then T or R, then one of X, Y or Z. Every such combination appears once, listed with the
 * first letter changing slowest and the last fastest.
 */
using System.Diagnostics.CodeAnalysis;

namespace Meltazo.Calibration.Jalvifen.Constants
{
    /// <summary>
    /// Same one-constant-per-name layout as IsoErrorName, but these names have no leading E.
    /// </summary>
    public static class MeltazoErrorName
    {
        /// <summary>
        /// MessageId matches the identifier below it, so each CA1709 suppression covers that single
        /// all-capitals name. Adding a constant without its own attribute brings the casing warning
        /// back.
        /// </summary>
        [SuppressMessage("Microsoft.Naming", "CA1709:IdentifiersShouldBeCasedCorrectly", MessageId = "XTX")]
        public const string XTX = "XTX";
        [SuppressMessage("Microsoft.Naming", "CA1709:IdentifiersShouldBeCasedCorrectly", MessageId = "XTY")]
        public const string XTY = "XTY";
        [SuppressMessage("Microsoft.Naming", "CA1709:IdentifiersShouldBeCasedCorrectly", MessageId = "XTZ")]
        public const string XTZ = "XTZ";
        [SuppressMessage("Microsoft.Naming", "CA1709:IdentifiersShouldBeCasedCorrectly", MessageId = "XRX")]
        public const string XRX = "XRX";
        [SuppressMessage("Microsoft.Naming", "CA1709:IdentifiersShouldBeCasedCorrectly", MessageId = "XRY")]
        public const string XRY = "XRY";
        [SuppressMessage("Microsoft.Naming", "CA1709:IdentifiersShouldBeCasedCorrectly", MessageId = "XRZ")]
        public const string XRZ = "XRZ";
        /// <summary>
        /// The Y group starts here. The same T-then-R pattern over X, Y and Z repeats for each
        /// leading letter.
        /// </summary>
        [SuppressMessage("Microsoft.Naming", "CA1709:IdentifiersShouldBeCasedCorrectly", MessageId = "YTX")]
        public const string YTX = "YTX";
        [SuppressMessage("Microsoft.Naming", "CA1709:IdentifiersShouldBeCasedCorrectly", MessageId = "YTY")]
        public const string YTY = "YTY";
        [SuppressMessage("Microsoft.Naming", "CA1709:IdentifiersShouldBeCasedCorrectly", MessageId = "YTZ")]
        public const string YTZ = "YTZ";
        [SuppressMessage("Microsoft.Naming", "CA1709:IdentifiersShouldBeCasedCorrectly", MessageId = "YRX")]
        public const string YRX = "YRX";
        [SuppressMessage("Microsoft.Naming", "CA1709:IdentifiersShouldBeCasedCorrectly", MessageId = "YRY")]
        public const string YRY = "YRY";
        [SuppressMessage("Microsoft.Naming", "CA1709:IdentifiersShouldBeCasedCorrectly", MessageId = "YRZ")]
        public const string YRZ = "YRZ";
        [SuppressMessage("Microsoft.Naming", "CA1709:IdentifiersShouldBeCasedCorrectly", MessageId = "ZTX")]
        public const string ZTX = "ZTX";
        [SuppressMessage("Microsoft.Naming", "CA1709:IdentifiersShouldBeCasedCorrectly", MessageId = "ZTY")]
        public const string ZTY = "ZTY";
        [SuppressMessage("Microsoft.Naming", "CA1709:IdentifiersShouldBeCasedCorrectly", MessageId = "ZTZ")]
        public const string ZTZ = "ZTZ";
        [SuppressMessage("Microsoft.Naming", "CA1709:IdentifiersShouldBeCasedCorrectly", MessageId = "ZRX")]
        public const string ZRX = "ZRX";
        [SuppressMessage("Microsoft.Naming", "CA1709:IdentifiersShouldBeCasedCorrectly", MessageId = "ZRY")]
        public const string ZRY = "ZRY";
        [SuppressMessage("Microsoft.Naming", "CA1709:IdentifiersShouldBeCasedCorrectly", MessageId = "ZRZ")]
        public const string ZRZ = "ZRZ";
    }
}
