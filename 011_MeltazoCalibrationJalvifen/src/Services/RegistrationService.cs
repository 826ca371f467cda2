using System;
using System.Collections.Generic;
using System.Diagnostics.CodeAnalysis;
using System.Linq;
using System.Reflection;
using System.Threading;
using System.Threading.Tasks;
using MixedLib;
using Meltazo.Calibration.Jalvifen.Properties;

namespace Meltazo.Calibration.Jalvifen.Services
{
    /// <summary>
    /// Service which provides automatic activation of the product.
    /// </summary>
    public sealed class RegistrationService : IRegistrationService, IDisposable
    {
        /// <summary>
        /// The product name, must match the product name carried on the back of the Sentinel key CD
        /// </summary>
        private string m_productName = "XCal-Capture";

        /// <summary>
        /// The publisher, must match the publisher carried on the back of the Sentinel key CD
        /// </summary>
        private string m_publisher = "Meltazo plc";

        /// <summary>
        /// The activation key, must match exactly as carried on the back of the Sentinel key CD.
        /// It is recommended to use the "Paste As > Unicode Text" option to guarantee that the data has been
        /// entered correctly.
        /// </summary>
        private string m_activationKey = "YOUR-ACTIVATION-KEY";

        /// <summary>
        /// TaskCompletionSource for the result of the activation process.
        /// </summary>
        private TaskCompletionSource<bool> m_tcs;

        /// <summary>
        /// Product initialisation manager provided by Sentinel API.
        /// </summary>
        private CMLicenseInitMgr m_initMgr;

        /// <summary>
        /// Object which controls activation process.
        /// </summary>
        private CMAutomaticActivation m_activationObj;

        /// <summary>
        /// Initializes a new instance of the <see cref="RegistrationService"/> class.
        /// </summary>
        public RegistrationService()
        {
        }

        /// <summary>
        /// Registers the product using a Sentinel licence with the user registration.
        /// </summary>
        /// <param name="registration">The registration.</param>
        /// <returns>
        /// Task result - true for successful 
        /// </returns>
        public async Task<bool> RegisterProductAsync(UserRegistration registration)
        {
            if (registration == null)
            {
                throw new ArgumentNullException("registration");
            }

            // Activation is cancelled after 60000 ms (60 seconds). Cancellation makes the awaited
            // task throw OperationCanceledException, and the method then returns false.
            CancellationTokenSource cts = new CancellationTokenSource(60000);

            bool res = false;

            try
            {
                res = await DoWork(registration, cts.Token);
            }

            catch (OperationCanceledException)
            {
                //no action required - task will already have been set up for exception handling
            }

            finally
            {
                // The event is unsubscribed and both Sentinel objects are disposed after every
                // attempt, whatever the outcome. Any exception here is swallowed, so the result is
                // still returned.
                try
                {
                    m_activationObj.OnActionCompleteResult -= activationObj_OnActionCompleteResult;
                    m_activationObj.Dispose();
                    m_initMgr.Dispose();
                }

                catch
                {
                    //no action required on dispose
                }
            }

            return res;
        }

        /// <summary>
        /// Does the automatic activation work.
        /// </summary>
        /// <param name="registration">Supplied user registration</param>
        /// <param name="token">Cancellation token</param>
        /// <returns>Task representing the activation</returns>
        [SuppressMessage("Microsoft.Reliability", "CA2000:Dispose objects before losing scope")]
        [SuppressMessage("Microsoft.Design", "CA1031:DoNotCatchGeneralExceptionTypes")]
        private Task<bool> DoWork(UserRegistration registration, CancellationToken token)
        {
            // A new completion source is made for each call. The callback completes it, or the
            // timeout cancels it, whichever happens first.
            m_tcs = new TaskCompletionSource<bool>();

            // TrySetCanceled is used so that it does nothing if the callback has already set a
            // result.
            token.Register(() => { m_tcs.TrySetCanceled(); });

            m_initMgr = new CMLicenseInitMgr(m_productName, m_publisher);

            m_activationObj = new CMAutomaticActivation(GetAllCustomAttributes(registration));

            var activationKeys = new List<string> { m_activationKey };

            try
            {
                if (m_activationObj != null)
                {
                    // The handler is attached before AutomaticAction starts, so a result reported
                    // during that call is not lost.
                    m_activationObj.OnActionCompleteResult += activationObj_OnActionCompleteResult;

                    m_activationObj.AutomaticAction(activationKeys, Settings.Default.LicenceServer);
                }
            }
            catch (Exception)
            {
                // A synchronous failure when starting activation completes the task with false
                // instead of throwing to the caller.
                m_tcs.SetResult(false);
            }

            return m_tcs.Task;
        }

        /// <summary>
        /// Activations the object_ on action complete result.
        /// </summary>
        /// <param name="bResult">if set to <c>true</c> [b result].</param>
        /// <param name="ex">The <see cref="CMMixedException"/> instance containing the event data.</param>
        private void activationObj_OnActionCompleteResult(bool bResult, CMMixedException ex)
        {
            // SetResult throws if the task has already been cancelled by the timeout, so a late
            // callback raises an exception here.
            if (ex == null)
            {
                m_tcs.SetResult(bResult);
            }
            else if (ex.GetReason() == EMExceptionReason.EM_RES_ALREADY_CLAIMED)
            {
                m_tcs.SetResult(true);
            }
            else
            {
                m_tcs.SetResult(false);
            }
        }

        /// <summary>
        /// Returns all custom attributes from the user's details that should be attached to the Sentinel file.
        /// </summary>
        /// <param name="details">The details.</param>
        /// <returns>A dictionary of user registration info</returns>
        private static Dictionary<string, string> GetAllCustomAttributes(UserRegistration details)
        {
            Dictionary<string, string> customAttributes = new Dictionary<string, string>();

            // Empty or null fields are left out rather than sent blank. Values that are present
            // are trimmed.
            if (!string.IsNullOrEmpty(details.Name))
            {
                customAttributes.Add("CUSTOMER_NAME", details.Name.Trim());
            }

            if (!string.IsNullOrEmpty(details.Company))
            {
                customAttributes.Add("CUSTOMER_COMPANY_NAME", details.Company.Trim());
            }

            if (!string.IsNullOrEmpty(details.Country))
            {
                customAttributes.Add("CUSTOMER_ADDRESS_COUNTRY", details.Country.Trim());
            }

            if (!string.IsNullOrEmpty(details.EmailAddress))
            {
                customAttributes.Add("CUSTOMER_EMAIL", details.EmailAddress.Trim());
            }

            // The two consent flags are always sent, as "True" or "False".
            customAttributes.Add("CUSTOMER_MELTAZO_ANALYTICS", details.MeltazoImprovementProgrammeOptIn.ToString());
            customAttributes.Add("CUSTOMER_MELTAZO_DIRECT_MARKETING", details.MarketingAccepted.ToString());

            var installedVersion = GetVersion();

            if (!string.IsNullOrEmpty(installedVersion))
            {
                customAttributes.Add("SOFTWARE_VERSION", installedVersion.Trim());
            }

            var pcName = Environment.MachineName;

            if (!string.IsNullOrEmpty(pcName))
            {
                customAttributes.Add("CUSTOMER_TARGET_PC_NAME", pcName.Trim());
            }

            var operatingSystem = Environment.OSVersion.ToString();

            if (!string.IsNullOrEmpty(operatingSystem))
            {
                customAttributes.Add("CUSTOMER_OS", operatingSystem.Trim());
            }

            var domainName = Environment.UserDomainName;

            if (!string.IsNullOrEmpty(domainName))
            {
                customAttributes.Add("CUSTOMER_DOMAIN_NAME", domainName.Trim());
            }

            var language = Thread.CurrentThread.CurrentCulture.Name;

            if (!string.IsNullOrEmpty(language))
            {
                customAttributes.Add("CUSTOMER_LANGUAGE", language.Trim());
            }

            return customAttributes;
        }

        /// <summary>
        /// Gets the version.
        /// </summary>
        /// <returns>Returns the product name and the version</returns>
        private static string GetVersion()
        {
            var assembly = Assembly.GetEntryAssembly();

            // First() throws if the entry assembly has no AssemblyProductAttribute.
            // GetEntryAssembly can be null when the code is not hosted by a managed executable.
            var prod = (AssemblyProductAttribute)(assembly.GetCustomAttributes(typeof(AssemblyProductAttribute), false).First());

            // The result is the product name and the assembly version joined by a space.
            return prod.Product + " " + assembly.GetName().Version;
        }

        /// <summary>
        /// Clean up any resources.
        /// </summary>
        [SuppressMessage("Microsoft.Design", "CA1031:DoNotCatchGeneralExceptionTypes")]
        public void Dispose()
        {
            try
            {
                if (m_activationObj != null)
                {
                    m_activationObj.OnActionCompleteResult -= activationObj_OnActionCompleteResult;
                    m_activationObj.Dispose();
                }

                if (m_initMgr != null)
                {
                    m_initMgr.Dispose();
                }
            }

            catch
            {
                //no action required on dispose
            }
        }
    }
}
