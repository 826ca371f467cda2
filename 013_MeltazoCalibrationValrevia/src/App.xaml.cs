/*
 * Starts the WPF application. It installs handlers for unhandled exceptions on the dispatcher and
 * the app domain, moves the working directory to the executable's folder, and sets the thread
 * culture from the supported list. It then runs AnalysisBootstrapper behind a splash screen,
 * passing the parsed command line. Startup failures are written to the Windows event log and shown
 * in a dialog. A dispatcher exception is reported and marked handled so the app keeps running,
 * while an app-domain exception ends the process with exit code 1.
 */
using System;
using System.Diagnostics;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Text;
using System.Threading;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Threading;

using Microsoft.Practices.Prism;
using Microsoft.Practices.Prism.Logging;

using Meltazo.Calibration.Valrevia.Infrastructure.Entities;
using Meltazo.Calibration.Valrevia.Infrastructure.Library;
using Meltazo.Calibration.Valrevia.Infrastructure.Library.Services;
using Meltazo.Calibration.Valrevia.Infrastructure.Library.ViewModels;
using Meltazo.Calibration.Valrevia.Presentation.UI;
using Meltazo.Calibration.Valrevia.Presentation.UI.Services;
using Meltazo.Calibration.Valrevia.Presentation.UI.Views;

namespace Meltazo.Calibration.Valrevia
{
    /// <summary>
    /// Interaction logic for App.xaml
    /// </summary>
    public partial class App : Application
    {
        /// <summary>
        /// Created in OnStartup before SetApplicationCulture, which logs through it.
        /// </summary>
        private ILoggerFacade m_logger;

        /// <summary>
        /// Run when the app start.
        /// </summary>
        /// <param name="e"> information about event</param>
        protected override void OnStartup(StartupEventArgs e)
        {
            // The handlers are hooked first so that exceptions from everything below, including
            // the bootstrapper, reach them.
            Application.Current.DispatcherUnhandledException += Current_DispatcherUnhandledException;
            AppDomain.CurrentDomain.UnhandledException += AppDomainUnhandledException;

            // This is needed to make sure the current directory contains the plugins
            FileInfo assemblyInfo = new FileInfo(Assembly.GetExecutingAssembly().Location);
            if (assemblyInfo.Directory != null)
            {
                Directory.SetCurrentDirectory(assemblyInfo.Directory.FullName);
            }

            // Must exist before SetApplicationCulture; if it were null, the culture code would
            // throw into its catch and fall back to an English UI culture only.
            m_logger = new FileBasedTextLogger("Explore", true);
            this.SetApplicationCulture();

            LonsbroughSplashScreen splashScreen = new LonsbroughSplashScreen();
            splashScreen.DataContext = new LonsbroughSplashScreenViewModel();
            // Shown before bootstrapping, which loads and scans every DLL, and closed on both the
            // success path and the failure path.
            splashScreen.Show();

            base.OnStartup(e);

            // The parameterless constructor means full application mode with a shell window, so
            // CmdArgs must be assigned before Run reads it.
            AnalysisBootstrapper bootStrapper = new AnalysisBootstrapper();
            bootStrapper.CmdArgs = new CommandLineArgs(e.Args);

            try
            {
                SetSecurityCertificates();
                // Run builds the container, scans the plugins, then creates and shows the shell;
                // any exception from it lands in the catch below.
                bootStrapper.Run();
                splashScreen.Close();
            }
            catch (Exception exc)
            {
                string mesg = "An unknown problem has occurred in the application. " + exc.ToString();
                string stackLines = "\r\n" + exc.StackTrace;
                // Logged under a fixed event source with the full exception text followed by its
                // stack trace.
                EventLog.WriteEntry("Meltazo.Calibration.Explore", mesg + stackLines, EventLogEntryType.Error);
                splashScreen.Close();
                new ModalDialogService().ShowMsg("A problem has occurred in the application. " + exc.Message, "Error", MessageBoxImage.Error);
            }
        }

        /// <summary>
        /// Handle unhandled errors
        /// </summary>
        /// <param name="sender">Source of error</param>
        /// <param name="e">arguments containing error info</param>
        private void AppDomainUnhandledException(object sender, UnhandledExceptionEventArgs e)
        {
            string mesg = "An unknown problem has occurred in the application. " + e.ToString();
            // ExceptionObject need not be an Exception; in that case the message is written
            // without a stack trace.
            Exception ex = e.ExceptionObject as Exception;
            string detailed = string.Empty;
            if (ex != null)
            {
                detailed = "\r\n" + ex.StackTrace;
            }

            EventLog.WriteEntry("Meltazo.Calibration.Explore", mesg + detailed, EventLogEntryType.Error);
            new ModalDialogService().ShowMsg(mesg, "Error", MessageBoxImage.Error);
            // The process ends with exit code 1 once the dialog call returns.
            Environment.Exit(1);
        }

        private void Current_DispatcherUnhandledException(object sender, System.Windows.Threading.DispatcherUnhandledExceptionEventArgs e)
        {
            string mesg = "An error occurred!";
            if (e != null && e.Exception != null)
            {
                mesg = e.Exception.Message;
            }

            string logMesg = "An error occurred!. " + e.Exception.Message;
            // Logged at Information level, unlike the Error entries written for startup and
            // app-domain failures.
            EventLog.WriteEntry("Meltazo.Calibration.Explore", logMesg, EventLogEntryType.Information);
            new ModalDialogService().ShowMessage(mesg, "Error", MessageBoxImage.Error);
            // Marking the exception handled stops WPF from terminating the app, so the dispatcher
            // keeps processing messages.
            e.Handled = true;
        }

        /// <summary>
        /// Builds a readable description of the given culture.
        /// </summary>
        private string GetDescriptiveCultureInfo(CultureInfo culture)
        {
            // One label and value per line, used in the log entries for the detected and the
            // chosen culture.
            StringBuilder sb = new StringBuilder();
            sb.AppendLine("Name: " + culture.Name);
            sb.AppendLine("NativeName: " + culture.NativeName);
            sb.AppendLine("LCID: " + culture.LCID);
            sb.AppendLine("DisplayName: " + culture.DisplayName);
            sb.AppendLine("EnglishName: " + culture.EnglishName);
            sb.AppendLine("Parent: " + culture.Parent);
            sb.AppendLine("ThreeLetterISOLanguageName: " + culture.ThreeLetterISOLanguageName);
            sb.AppendLine("TwoLetterISOLanguageName: " + culture.TwoLetterISOLanguageName);
            return sb.ToString();
        }

        /// <summary>
        /// Sets the culture for the application.
        /// If the current CurrentUICulture is not supported by the application, it will adopt the Parent's language. 
        /// If that is not supported either, it will display in English
        /// </summary>
        private void SetApplicationCulture()
        {
            try
            {
                // Matching starts from the formatting culture, not the UI culture; the UI culture
                // is only logged.
                CultureInfo culture = Thread.CurrentThread.CurrentCulture;
                m_logger.Log("Detected culture: " + this.GetDescriptiveCultureInfo(culture), Category.Info, Priority.None);
                m_logger.Log("Detected UI culture: " + this.GetDescriptiveCultureInfo(Thread.CurrentThread.CurrentUICulture), Category.Info, Priority.None);

                System.Collections.Generic.IList<CultureInfo> cultures = ApplicationSettingsMgr.Instance.GetSupportedCultures();
                CultureInfo selectedCulture = null;

                // Falls back in three steps against the supported list: exact name, then the
                // parent's name, then the two-letter language. Example: with current culture de-AT
                // and only de-DE supported, the exact check and the parent check ("de") both fail,
                // and the language check picks de-DE.
                selectedCulture = cultures.Where(delegate(CultureInfo Listed)
                {
                    return Listed.Name == culture.Name;
                }

               ).FirstOrDefault();

                if (selectedCulture == null)
                {
                    // Exact culture not supported; find parent
                    m_logger.Log("Exact culture not supported...", Category.Info, Priority.None);
                    selectedCulture = cultures.Where(delegate(CultureInfo Listed)
                    {
                        return Listed.Name == culture.Parent.Name;
                    }

                   ).FirstOrDefault();
                }

                if (selectedCulture == null)
                {
                    // Parent culture not supported; find language
                    m_logger.Log("Parent culture matched, not supported...", Category.Info, Priority.None);
                    selectedCulture = cultures.Where(delegate(CultureInfo Listed)
                    {
                        return Listed.TwoLetterISOLanguageName == culture.TwoLetterISOLanguageName;
                    }

                   ).FirstOrDefault();
                }

                if (selectedCulture == null)
                {
                    // language not supported; use English
                    m_logger.Log("Language ISO name for culture not supported... Defaulting to English", Category.Info, Priority.None);
                    // When nothing matches, neutral English is used whatever the supported list
                    // holds.
                    selectedCulture = new CultureInfo(@"en");
                }

                Thread.CurrentThread.CurrentUICulture = selectedCulture;
                // Both the UI culture and the formatting culture are set, on the current thread
                // only.
                Thread.CurrentThread.CurrentCulture = selectedCulture;

                m_logger.Log("Culture set for the application is " + this.GetDescriptiveCultureInfo(selectedCulture), Category.Info, Priority.None);
            }
            catch (Exception)
            {
                // On failure only the UI culture falls back to English; the formatting culture
                // stays as it was when the failure occurred.
                Thread.CurrentThread.CurrentUICulture = new CultureInfo("en");
            }
        }

        private void SetSecurityCertificates()
        {
        }
    }
}
