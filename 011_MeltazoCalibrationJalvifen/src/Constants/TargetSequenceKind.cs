using System.Diagnostics.CodeAnalysis;

namespace Meltazo.Calibration.Jalvifen.Constants
{
    /// <summary>
    /// User chosen target sequences.
    /// </summary>
    public static class TargetSequenceKind
    {
        /// <summary>
        /// Linear sequence.
        /// </summary>
        public const string Linear = "Linear";

        /// <summary>
        /// Pilgrim sequence.
        /// </summary>
        public const string Pilgrim = "Pilgrim";

        /// <summary>
        /// ISO 10360 sequence.
        /// </summary>
        [SuppressMessage("Microsoft.Naming", "CA1704:IdentifiersShouldBeSpelledCorrectly", MessageId = "Iso")]
        public const string Iso10360 = "ISO-10360";

        /// <summary>
        /// Pendulum sequence.
        /// </summary>
        public const string Pendulum = "Pendulum";

        /// <summary>
        /// User defined sequence where each individual target has been defined by user.
        /// </summary>
        public const string UserDefined = "UserDefined";
    }
}
