/*
 * Chooses file or database storage; XmlEnum sets each XML name to the member's own name.
 */
using System.Xml.Serialization;

namespace Meltazo.Calibration.Valrevia.Persistence
{
  public enum PersistenceType
  {
    [XmlEnumAttribute("Files")]
    Files,
    [XmlEnumAttribute("Database")]
    Database
  }
}
