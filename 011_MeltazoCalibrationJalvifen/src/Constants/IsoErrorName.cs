/*
 * Holds eighteen string constants, each equal to its own identifier, so other code can use these
 * names without repeating literals. The first nine put E before each pairing of X, Y and Z with X,
 * Y and Z; the other nine put E before each pairing of A, B and C with X, Y and Z.
 */
using System.Diagnostics.CodeAnalysis;

namespace Meltazo.Calibration.Jalvifen.Constants
{
    public static class IsoErrorName
    {
        /// <summary>
        /// Each CA1709 suppression names its own identifier in MessageId, so the casing rule is
        /// silenced for that one all-capitals name only. A new constant needs its own attribute to
        /// stay free of the warning.
        /// </summary>
        [SuppressMessage("Microsoft.Naming", "CA1709:IdentifiersShouldBeCasedCorrectly", MessageId = "EXX")]
        public const string EXX = "EXX";
        [SuppressMessage("Microsoft.Naming", "CA1709:IdentifiersShouldBeCasedCorrectly", MessageId = "EXY")]
        public const string EXY = "EXY";
        [SuppressMessage("Microsoft.Naming", "CA1709:IdentifiersShouldBeCasedCorrectly", MessageId = "EXZ")]
        public const string EXZ = "EXZ";
        [SuppressMessage("Microsoft.Naming", "CA1709:IdentifiersShouldBeCasedCorrectly", MessageId = "EYX")]
        public const string EYX = "EYX";
        [SuppressMessage("Microsoft.Naming", "CA1709:IdentifiersShouldBeCasedCorrectly", MessageId = "EYY")]
        public const string EYY = "EYY";
        [SuppressMessage("Microsoft.Naming", "CA1709:IdentifiersShouldBeCasedCorrectly", MessageId = "EYZ")]
        public const string EYZ = "EYZ";
        [SuppressMessage("Microsoft.Naming", "CA1709:IdentifiersShouldBeCasedCorrectly", MessageId = "EZX")]
        public const string EZX = "EZX";
        [SuppressMessage("Microsoft.Naming", "CA1709:IdentifiersShouldBeCasedCorrectly", MessageId = "EZY")]
        public const string EZY = "EZY";
        [SuppressMessage("Microsoft.Naming", "CA1709:IdentifiersShouldBeCasedCorrectly", MessageId = "EZZ")]
        public const string EZZ = "EZZ";
        /// <summary>
        /// The second group of nine is ordered by its last letter. A, B and C come first with X,
        /// then with Y, then with Z.
        /// </summary>
        [SuppressMessage("Microsoft.Naming", "CA1709:IdentifiersShouldBeCasedCorrectly", MessageId = "EAX")]
        public const string EAX = "EAX";
        [SuppressMessage("Microsoft.Naming", "CA1709:IdentifiersShouldBeCasedCorrectly", MessageId = "EBX")]
        public const string EBX = "EBX";
        [SuppressMessage("Microsoft.Naming", "CA1709:IdentifiersShouldBeCasedCorrectly", MessageId = "ECX")]
        public const string ECX = "ECX";
        [SuppressMessage("Microsoft.Naming", "CA1709:IdentifiersShouldBeCasedCorrectly", MessageId = "EAY")]
        public const string EAY = "EAY";
        [SuppressMessage("Microsoft.Naming", "CA1709:IdentifiersShouldBeCasedCorrectly", MessageId = "EBY")]
        public const string EBY = "EBY";
        [SuppressMessage("Microsoft.Naming", "CA1709:IdentifiersShouldBeCasedCorrectly", MessageId = "ECY")]
        public const string ECY = "ECY";
        [SuppressMessage("Microsoft.Naming", "CA1709:IdentifiersShouldBeCasedCorrectly", MessageId = "EAZ")]
        public const string EAZ = "EAZ";
        [SuppressMessage("Microsoft.Naming", "CA1709:IdentifiersShouldBeCasedCorrectly", MessageId = "EBZ")]
        public const string EBZ = "EBZ";
        [SuppressMessage("Microsoft.Naming", "CA1709:IdentifiersShouldBeCasedCorrectly", MessageId = "ECZ")]
        public const string ECZ = "ECZ";
    }
}
