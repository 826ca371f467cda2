/*
 * Runs three start-up jobs as soon as the application view model is built, using injected services
 * for update checks, user interaction and product registration. On the first run it opens the
 * settings dialog, then it starts an asynchronous check for a newer installer and an asynchronous
 * online registration from a saved details file. The update and registration results arrive on
 * worker-thread continuations. Anything that shows UI is posted back through the
 * SynchronizationContext captured in the constructor. Results are recorded in Settings.Default
 * flags, which decide whether the next call shows a dialog again or skips the work.
 */
using System;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Resources;
using System.Threading;
using System.Threading.Tasks;
using System.Windows.Input;
using Meltazo.Calibration.CheckForUpdatesService;
using Meltazo.Calibration.Jalvifen.Infrastructure;
using Meltazo.Calibration.Jalvifen.Models;
using Meltazo.Calibration.Jalvifen.Properties;
using Meltazo.Calibration.Jalvifen.Services;
using Meltazo.Calibration.Jalvifen.Views.Commands;

namespace Meltazo.Calibration.Jalvifen.ViewModels
{
    /// <summary>
    /// Application ViewModel holding model of entire GUI
    /// Use an Instance rather than Singleton
    /// </summary>
    public class ApplicationViewModel : ViewModelBase
    {
        private const string JalvifenInstallerUpgradeCode = "6897DDB9-59AC-4C1F-807D-D0FF2816890A";
        private const string ClientName = "update-client@vendor.example";
        private readonly ICheckForSoftwareUpdatesService m_updateService;
        private readonly IInteractionService m_interactionService;
        private readonly IRegistrationService m_registrationService;
        private readonly ICommand m_modifySettingsCommand;
        private SoftwareUpdateInfo m_softwareUpdateInfo;
        private SynchronizationContext m_context;

        public ApplicationViewModel(ICheckForSoftwareUpdatesService checkForUpdatesService, IInteractionService interactionService, IRegistrationService registrationService, ModifySettingsCommand modifySettingsCommand)
        {
            Guard.ArgumentNotNull(checkForUpdatesService, "checkForUpdatesService");
            Guard.ArgumentNotNull(interactionService, "interactionService");
            Guard.ArgumentNotNull(registrationService, "registrationService");
            Guard.ArgumentNotNull(modifySettingsCommand, "modifySettingsCommand");

            m_updateService = checkForUpdatesService;
            m_interactionService = interactionService;
            m_registrationService = registrationService;
            m_modifySettingsCommand = modifySettingsCommand;
            // Captured before any task starts, so later posts reach the thread that built this
            // object; DisplaySettings and PopulateSoftwareUpdateInfo depend on it.
            m_context = SynchronizationContext.Current;

            // Order matters: the settings dialog is queued first, then the update check and
            // registration start without being awaited.
            FirstTimeShowSettings();
            CheckForUpdates();
            RegisterOnline();

        }

        private void FirstTimeShowSettings()
        {
            if (Settings.Default.FirstStartup)
            {
                // The task only posts work to the captured context, so waiting on it blocks just
                // until the post is queued, not until the dialog closes.
                using (var task = new Task(DisplaySettings))
                {
                    task.Start();
                    task.Wait();
                }
            }
        }

        private void CheckForUpdates()
        {
            // The version passed in is the one the update service compares against the latest
            // installer.
            var name = Assembly.GetCallingAssembly().GetName();
            // The continuation runs whether the task succeeds, faults or is cancelled, and
            // PopulateSoftwareUpdateInfo sorts those cases out.
            m_updateService.GetLatestSoftwareVersionInfo(JalvifenInstallerUpgradeCode, ClientName, name.Version)
                .ContinueWith(t => PopulateSoftwareUpdateInfo(t));
        }

        private void RegisterOnline()
        {
            if (Settings.Default.OnlineRegistrationComplete)
            {
                return;
            }

            // Environment.GetCommandLineArgs includes the executable path, and Contains matches
            // only an argument that is exactly "/e".
            if (Environment.GetCommandLineArgs().Contains("/e"))
            {
                return;
            }

            // Registration runs only if a details file exists under the local application data
            // folder; without it nothing is sent and the flag stays false.
            var registrationsPath = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), "Meltazo plc", "CARTO", "RegistrationDetails");

            if (File.Exists(registrationsPath))
            {
                var userRegistration = UserRegistration.DeserializeObject(File.ReadAllText(registrationsPath));
                m_registrationService.RegisterProductAsync(userRegistration).ContinueWith(t => RegisterProduct(t));
            }
        }

        private static object RegisterProduct(Task<bool> t)
        {
            // A faulted or cancelled registration leaves OnlineRegistrationComplete untouched, so
            // a later RegisterOnline call tries again.
            if (t.Status == TaskStatus.RanToCompletion)
            {
                Settings.Default.OnlineRegistrationComplete = t.Result;
            }

            return null;
        }

        private void DisplaySettings()
        {
            // Runs the settings command on the captured context, and clears FirstStartup only
            // after the command has run.
            m_context.Post(x =>
            {
                m_modifySettingsCommand.Execute(null);
                Settings.Default.FirstStartup = false;
            }, null);
        }

        private object PopulateSoftwareUpdateInfo(Task<SoftwareUpdateInfo> t)
        {
            // A failed check or a null result is ignored, and no dialog is shown.
            if (t.Status == TaskStatus.RanToCompletion && t.Result != null)
            {
                m_softwareUpdateInfo = t.Result;
                if (m_softwareUpdateInfo.UpdateIsAvailable && RemindShowUpdateSoftware())
                {
                    m_context.Post(x => ShowUpdateSoftware(), null);
                }
            }
            return null;
        }

        private bool RemindShowUpdateSoftware()
        {
            var versionSuppressed = new Version("0.0.0.0");
            var versionLatest = new Version("0.0.0.0");
            // A ProductVersion that cannot be parsed throws here, inside the continuation, so the
            // dialog is not posted.
            if (!Version.TryParse(m_softwareUpdateInfo.ProductVersion, out versionLatest))
            {
                throw new InvalidOperationException("check for updates product version format error");
            }

            if (Version.TryParse(Settings.Default.ReminderOffForVersion, out versionSuppressed) && versionSuppressed >= versionLatest)
            {
                return false;
            }

            return true;
        }

        private void ShowUpdateSoftware()
        {
            // A false answer from the dialog records this version, so later checks stay quiet
            // until a higher version appears.
            if (!m_interactionService.ShowSoftwareUpdateView(m_softwareUpdateInfo))
            {
                Settings.Default.ReminderOffForVersion = m_softwareUpdateInfo.ProductVersion;
            }
        }
    }
}
