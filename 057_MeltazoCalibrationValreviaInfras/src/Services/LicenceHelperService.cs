using System;
using Meltazo.Calibration.Valrevia.Infrastructure.Services;

namespace Meltazo.Calibration.Valrevia.Infrastructure.Library.Services
{
    /// <summary>
    /// Turns the licence details held by InfrastructureService into localised status texts. Both
    /// public methods yield "not activated" when details are missing or not activated. They differ
    /// for activated licences: ShowTrialLicenceAlertMessage returns an empty string for permanent
    /// licences and adds a day count only when five or fewer days remain, while
    /// GetCurrentShortLicenceStatus reports a permanent licence as fully licensed and, through
    /// CheckForLicenceExpiryDate, always adds the day count to an unexpired trial.
    /// </summary>
    public class LicenceHelperService
    {
        #region Instance Methods
        public static string ShowTrialLicenceAlertMessage()
        {
            string currentTrialAlert = string.Empty;

            if ((InfrastructureService.Instance.Details != null) && (InfrastructureService.Instance.Details.IsActivated))
            {
                // Permanent licences, and trials with no expiry date, leave the alert empty so no
                // alert is shown.
                if (!(InfrastructureService.Instance.Details.IsPermanent))
                {
                    if (InfrastructureService.Instance.Details.ExpiryDate != null)
                    {
                        if (InfrastructureService.Instance.Details.ExpiryDate.Value > DateTime.Now)
                        {
                            currentTrialAlert = LocalisedResourceService.Instance.GetString("LicenceTrial").Trim();
                            TimeSpan span = InfrastructureService.Instance.Details.ExpiryDate.Value - DateTime.Now;

                            // span.Days counts whole days only: 3 days 5 hours remaining gives 3
                            // and the status text; under 24 hours gives 0 and the one-day text,
                            // formatted with 0. With more than 5 days left only the "LicenceTrial"
                            // text is returned.
                            if (span.Days < 1)
                            {
                                currentTrialAlert += " " + string.Format(LocalisedResourceService.Instance.GetString("LicenceOneDayAlert").Trim(), span.Days);
                            }
                            else if (span.Days <= 5)
                            {
                                currentTrialAlert += " - " + string.Format(LocalisedResourceService.Instance.GetString("LicenceTrialStatus").Trim(), span.Days);
                            }
                        }
                        else
                        {
                            // An expiry time equal to or before now counts as expired; this
                            // resource text is not trimmed, unlike the trial texts.
                            currentTrialAlert = LocalisedResourceService.Instance.GetString("LicenceTrailExpired");
                        }
                    }
                }
            }
            else
            {
                currentTrialAlert = LocalisedResourceService.Instance.GetString("LicenceNotActivated");
            }

            return currentTrialAlert;
        }

        public static string GetCurrentShortLicenceStatus()
        {
            string currentTrialAlert = string.Empty;

            if ((InfrastructureService.Instance.Details != null) && (InfrastructureService.Instance.Details.IsActivated))
            {
                if (!InfrastructureService.Instance.Details.IsPermanent)
                {
                    // An unexpired trial with no expiry date gives an empty status.
                    if (InfrastructureService.Instance.Details.ExpiryDate != null)
                    {
                        currentTrialAlert = CheckForLicenceExpiryDate();
                    }
                }
                else
                {
                    currentTrialAlert = LocalisedResourceService.Instance.GetString("LicenceFullLicenced");
                }
            }
            else
            {
                currentTrialAlert = LocalisedResourceService.Instance.GetString("LicenceNotActivated");
            }

            return currentTrialAlert;
        }

        /// <summary>
        /// Requires Details and ExpiryDate to be non-null; the caller checks both before calling.
        /// </summary>
        private static string CheckForLicenceExpiryDate()
        {
            string currentTrialAlert;
            if (InfrastructureService.Instance.Details.ExpiryDate.Value > DateTime.Now)
            {
                currentTrialAlert = LocalisedResourceService.Instance.GetString("LicenceTrial").Trim();
                TimeSpan span = InfrastructureService.Instance.Details.ExpiryDate.Value - DateTime.Now;

                if (span.Days < 1)
                {
                    currentTrialAlert += " " + string.Format(LocalisedResourceService.Instance.GetString("LicenceOneDayAlert").Trim(), span.Days);
                }
                else
                {
                    // Unlike ShowTrialLicenceAlertMessage there is no five-day limit: 40 days left
                    // gives the trial text, " - " and the status formatted with 40.
                    currentTrialAlert += " - " + string.Format(LocalisedResourceService.Instance.GetString("LicenceTrialStatus").Trim(), span.Days);
                }
            }
            else
            {
                currentTrialAlert = LocalisedResourceService.Instance.GetString("LicenceTrailExpired");
            }

            return currentTrialAlert;
        }
        #endregion
    }
}
