/*
 * Turns a space-separated resource key into text: the first word is looked up as a resource for
 * the given culture, and any further words are appended unchanged.
 */
using System;
//using Meltazo.Calibration.Valrevia.Infrastructure.Library.Exceptions;
using Meltazo.Calibration.Valrevia.Infrastructure.Library.Services;
//using Meltazo.Calibration.Valrevia.Infrastructure.Library.Resources;
using System.Globalization;


namespace Meltazo.Calibration.Valrevia.Api
{
    /// <summary>
    /// Translates resource keys into localised strings.
    /// </summary>
    public class TranslationService
    {
        /// <summary>
        /// A null, empty or whitespace key returns an empty string without creating the resource
        /// service.
        /// </summary>
        public static string Translate(string resourceKey, CultureInfo culture)
        {
            string value = "";
            if (!String.IsNullOrWhiteSpace(resourceKey))
            {
                var svc = new LocalisedResourceService();
                // Empty entries are dropped, so runs of spaces count as one separator.
                var keyParts = resourceKey.Split(new[] { ' ' }, StringSplitOptions.RemoveEmptyEntries);
                if (keyParts.Length >= 1)
                {
                    value = svc.GetStringForCulture(keyParts[0].Trim(), culture);
                }
                if (keyParts.Length > 1)
                {
                    // Extra words are joined with no separator: "A B C" gives the localised text
                    // for A followed by "BC".
                    for (int i = 1; i < keyParts.Length; i++)
                    {
                        value += keyParts[i];
                    }
                }
            }
            return value;

        }

    }
}
