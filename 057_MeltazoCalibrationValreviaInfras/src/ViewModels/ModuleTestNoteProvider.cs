using System;
using System.Collections.Generic;
using Meltazo.Calibration.Valrevia.Model.Interface;
using System.Globalization;

namespace Meltazo.Calibration.Valrevia.Infrastructure.Library.ViewModels
{
    public class ModuleTestNoteProvider
    {
        public static string GetTestComments(ITestDocument test)
        {
            string comment = "";

            foreach (KeyValuePair<string, string> pair in test.Comments)
            {
                // This key is skipped. A test-notes pair is returned when present; otherwise the
                // value of the last pair reached overwrites any earlier one.
                if (!pair.Key.Equals("AngularToStraightnesConverted"))
                {
                    // The key is compared without case, so "TestNotes" matches too.
                    if (("_" + pair.Key.ToLower(CultureInfo.InvariantCulture)).Equals("_testnotes"))
                    {
                        comment = pair.Value;
                        break;
                    }
                    else
                    {
                        comment = pair.Value.ToString();
                    }
                }

            }

            return comment;
        }
    }
}
