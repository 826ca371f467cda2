/*
 * Reports whether a calibration test's comments mark its data as converted from angular to
 * straightness, by finding the matching comment key and parsing its value as a boolean.
 */
using Meltazo.Calibration.Valrevia.Model.Test;

namespace Meltazo.Calibration.Valrevia.Infrastructure.Library.Services
{
    public static class AngstHelperService
    {
        #region Methods
        public static bool IsAngstData(CalibrationTestDocument test)
        {
            foreach (System.Collections.Generic.KeyValuePair<string, string> pair in test.Comments)
            {
                // The key match is exact and case-sensitive; the first match decides the result,
                // and Convert.ToBoolean throws FormatException for any value other than "True" or
                // "False" (case ignored).
                if (pair.Key.Equals("AngularToStraightnesConverted"))
                {
                    if (System.Convert.ToBoolean(pair.Value))
                    {
                        return true;
                    }
                    else
                    {
                        return false;
                    }
                }
            }
            // No matching comment, including an empty collection, counts as not converted.
            return false;
        }
        #endregion
    }
}
