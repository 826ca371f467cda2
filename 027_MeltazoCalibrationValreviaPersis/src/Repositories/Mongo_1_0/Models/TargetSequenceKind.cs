/*
 * Holds target sequence names as string constants rather than enum values, so they compare as
 * plain text.
 */
using System.Diagnostics.CodeAnalysis;

namespace Meltazo.Calibration.Valrevia.Persistence.Repositories.Mongo_1_0.Models
{ 
  public static class TargetSequenceKind
  {
    public const string Linear = "Linear";
    public const string Pilgrim = "Pilgrim";
    /// <summary>
    /// Iso10360 is the one constant whose text differs from its name, since the text contains a
    /// hyphen.
    /// </summary>
    [SuppressMessage("Microsoft.Naming", "CA1704:IdentifiersShouldBeSpelledCorrectly", MessageId = "Iso")]
    public const string Iso10360 = "ISO-10360";
    public const string Pendulum = "Pendulum";
    public const string UserDefined = "UserDefined";
  }
}
