/*
 * Converts date text to a DateTime and returns default(DateTime) when nothing parses, which
 * callers treat as failure.
 */
using System;
using System.Globalization;

namespace Meltazo.Calibration.Valrevia.Persistence.Parsers
{
    public class ParserUtility
    {
        public static DateTime GetDateTime(string dateString)
        {
            var result = new DateTime();
            var success = DateTime.TryParse(dateString, out result);
            if (!success)
            {
                // Fallback after general parsing fails: apostrophes are removed, then four fixed
                // en-US formats are tried.
                dateString = dateString.Trim();
                dateString = dateString.Replace("'", "");
                var format = new[] { "yyyy-MM-dd HH:mm", "HH:mm MMM dd yy", "HH:mm MMM d yy", "HH:mm dd MMM yy" };
                var dateProvider = new CultureInfo("en-US");
                DateTime.TryParseExact(dateString, format, dateProvider, DateTimeStyles.AllowWhiteSpaces, out result);
            }

            return result;
        }
    }
}
