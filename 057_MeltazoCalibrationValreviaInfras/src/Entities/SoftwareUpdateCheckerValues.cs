/*
 * Maps four localised update-reminder texts to the integers 0, 7, 30 and -99. Each call builds a
 * new dictionary, so it follows the current localised strings.
 */
using System.Collections.Generic;
using Meltazo.Calibration.Valrevia.Infrastructure.Library.Services;

namespace Meltazo.Calibration.Valrevia.Infrastructure.Library.Entities
{
    public class SoftwareUpdateCheckerValues
    {
        /// <summary>
        /// A method to return the Update Checker values as a Dictionary
        /// </summary>
        public static Dictionary<string, int> GetUpdateCheckerValues()
        {
            // Index initialisers overwrite rather than throw, so if two texts resolve alike, the
            // later value wins and fewer than four entries remain.
            return new Dictionary<string, int>
            {
                [LocalisedResourceService.Instance.GetString("SoftwareUpdateReminderText1")] = 0,
                [LocalisedResourceService.Instance.GetString("SoftwareUpdateReminderText2")] = 7,
                [LocalisedResourceService.Instance.GetString("SoftwareUpdateReminderText3")] = 30,
                [LocalisedResourceService.Instance.GetString("SoftwareUpdateReminderText4")] = -99,
            };
        }
    }
}
