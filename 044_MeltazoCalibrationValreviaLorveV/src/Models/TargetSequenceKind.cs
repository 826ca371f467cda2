using System.Diagnostics.CodeAnalysis;

namespace Meltazo.Calibration.Valrevia.LorveVik.Models
{
    /// <summary>
    ///   Describes the general pattern of targets that a test sequence comprises.
    /// </summary>
    public static class TargetSequenceKind
    {
        public const string Linear = "Linear";
        public const string Pilgrim = "Pilgrim";
        [SuppressMessage("Microsoft.Naming", "CA1704:IdentifiersShouldBeSpelledCorrectly", MessageId = "Iso")]
        public const string Iso10360 = "ISO-10360";
        public const string Pendulum = "Pendulum";
        public const string UserDefined = "UserDefined";
    }
}
