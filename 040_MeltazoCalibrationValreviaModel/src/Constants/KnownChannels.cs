/*
 * Defines string names for measurement channels, flatness methods and channel kinds, and maps
 * channel codes to the labels shown to users. Several constants share a value: Angular and
 * KindAngular are both "Angular", and Flatness and KindFlatness are both "Flatness", so they can
 * be used in each other's place as keys.
 */
using System.Collections.Generic;

namespace Meltazo.Calibration.Valrevia.Model.Constants
{
    public class KnownChannels
    {
        public const string Angular = "Angular";
        public const string Angular1 = "ARB";
        public const string Angular2 = "ARC";
        public const string Flatness = "Flatness";

        public const string FlatnessGrid = "Grid";
        public const string FlatnessMoody = "Moody";
        public const string FlatnessNewark = "Newark";
        public const string KindAngular = "Angular";
        public const string KindDynamic = "Dynamic";
        public const string KindFlatness = "Flatness";
        public const string KindLinear = "Linear";
        public const string KindStraightness = "Straightness";
        public const string Linear = "ATA";
        public const string Roll = "ARA";
        public const string Straightness1 = "ATB";
        public const string Straightness2 = "ATC";
        public const string Iso10360 = "ISO-10360 data";

        /// <summary>
        /// Builds a new dictionary on each call, so callers may change it freely. Only channel
        /// constants are keys, and the flatness method names and the kinds other than the shared
        /// ones have no label. A duplicate key added here would make this call throw
        /// ArgumentException.
        /// </summary>
        public static IDictionary<string, string> DisplayChannelNames()
        {
            return new Dictionary<string, string>()
            {
                { Linear, "Linear A" }, 
                { Straightness1, "Straightness B"},
                { Straightness2, "Straightness C"},
                { Roll, "Roll A"},
                { Angular1, "Pitch B"},
                { Angular2, "Yaw C"},
                { Angular, "Angular A"},
                { Flatness, "Flatness"},
                { Iso10360, "ISO-10360-2000"},
            };
        }
    }
}
