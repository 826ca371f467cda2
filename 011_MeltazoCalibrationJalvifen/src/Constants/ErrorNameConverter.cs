/*
 * Translates error names between two naming schemes using one fixed table of 18 pairs.
 * ConvertToIso matches the upper-cased input against keys and returns the paired value.
 * ConvertToMeltazo matches it against values and returns the paired key.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics.CodeAnalysis;
using System.Globalization;
using System.Linq;

namespace Meltazo.Calibration.Jalvifen.Constants
{
    public static class ErrorNameConverter
    {
        [SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods", MessageId = "0")]
        public static string ConvertToIso(string meltazoName)
        {
            Guard.ArgumentNotNullOrEmpty(meltazoName, nameof(meltazoName));

            var normalisedName = meltazoName.ToUpper(CultureInfo.InvariantCulture);

            // When nothing matches, FirstOrDefault yields a default KeyValuePair whose Value is
            // null. For example, "xry" becomes "XRY" and maps to "EBX".
            var isoName = ErrorNamesDictionary.Where(x => x.Key == normalisedName).FirstOrDefault().Value;

            // An unmatched name comes back exactly as passed, with its casing kept, so "abc" stays
            // "abc".
            return isoName ?? meltazoName;
        }

        [SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods", MessageId = "0")]
        public static string ConvertToMeltazo(string meltazoName)
        {
            Guard.ArgumentNotNullOrEmpty(meltazoName, nameof(meltazoName));

            var normalisedName = meltazoName.ToUpper(CultureInfo.InvariantCulture);

            // A reverse search of values, so "ebx" becomes "EBX" and returns the key "XRY".
            var isoName = ErrorNamesDictionary.Where(x => x.Value == normalisedName).FirstOrDefault().Key;

            return isoName ?? meltazoName;
        }

        static Dictionary<string, string> ErrorNamesDictionary = new Dictionary<string, string>
        {
            {"XRX", "EAX"},
            {"XRY", "EBX"},
            {"XRZ", "ECX"},

            {"XTX", "EXX"},
            {"XTY", "EYX"},
            {"XTZ", "EZX"},


            {"YRX", "EAY"},
            {"YRY", "EBY"},
            {"YRZ", "ECY"},

            {"YTX", "EXY"},
            {"YTY", "EYY"},
            {"YTZ", "EZY"},


            {"ZRX", "EAZ"},
            {"ZRY", "EBZ"},
            {"ZRZ", "ECZ"},

            {"ZTX", "EXZ"},
            {"ZTY", "EYZ"},
            {"ZTZ", "EZZ"},
        };
    }
}
