/*
 * Starts the WPF application and handles its process-wide failures. Startup runs in a fixed order:
 * set the culture, set the working directory, build Enterprise Library logging and the exception
 * policy, hook the unhandled-exception events, run the Prism bootstrapper, show a splash screen,
 * initialize on-demand modules, and register view factories per region depending on the product
 * version. The finally block always closes the splash screen, applies the theme, shows the main
 * window and navigates to the landing screen. Both unhandled-exception events share one handler,
 * which logs through every policy and ends the process.
 */
using System;
using System.CodeDom.Compiler;
using System.Collections.Generic;
using System.Diagnostics;
using System.Diagnostics.CodeAnalysis;
using System.Diagnostics.Tracing;
using System.Globalization;
using System.IO;
using System.Reflection;
using System.Threading;
using System.Windows;
using System.Windows.Markup;
using Microsoft.Practices.EnterpriseLibrary.ExceptionHandling;
using Microsoft.Practices.EnterpriseLibrary.ExceptionHandling.Logging;
using Microsoft.Practices.EnterpriseLibrary.Logging;
using Microsoft.Practices.EnterpriseLibrary.Logging.TraceListeners;
using Microsoft.Practices.Prism.Modularity;
using Microsoft.Practices.Prism.Regions;
using Microsoft.Practices.ServiceLocation;
using Microsoft.Practices.Unity;
using Meltazo.Calibration.Jalvifen.Constants;
using Meltazo.Calibration.Jalvifen.Models;
using Meltazo.Calibration.Jalvifen.Properties;
using Meltazo.Calibration.Jalvifen.Views;
using Meltazo.Calibration.Jalvifen.Views.Controls;
using Meltazo.Calibration.Jalvifen.Views.TestView;
using Meltazo.Calibration.Jalvifen.Views.XM60;

namespace Meltazo.Calibration.Jalvifen
{
    /// <summary>
    ///     The application provides the application bootstrapper and set-up after startup.
    /// </summary>
    [SuppressMessage("Microsoft.Maintainability", "CA1506:AvoidExcessiveClassCoupling")]
    public partial class App
    {
        #region Members

        /// <summary>
        ///     bootstraper (initiator) for the prism regions
        /// </summary>
        private Bootstrapper m_bootstrapper;

        /// <summary>
        ///     singleton exception manager
        /// </summary>
        private ExceptionManager m_exceptionManager;

        #endregion

        #region App Overrides

        /// <summary>
        ///   Creates and sets the main window and loads all of the views.
        /// </summary>
        /// <param name="e">The event data for the session startup.</param>
        [SuppressMessage(
	        "Microsoft.Maintainability",
	        "CA1502:AvoidExcessiveComplexity")]
        [SuppressMessage("Microsoft.Maintainability", "CA1506:AvoidExcessiveClassCoupling")]
        [SuppressMessage("Microsoft.Reliability", "CA2000:Dispose objects before losing scope")]
        protected override void OnStartup(StartupEventArgs e)
        {
            // Ensure the current culture passed into bindings is the OS culture.
            Thread.CurrentThread.CurrentUICulture = CultureInfo.CurrentCulture;
            // Without this override, WPF bindings format numbers and dates as en-US whatever the
            // OS culture is. Metadata for a type can only be overridden once per AppDomain, so
            // this must not run a second time.
            FrameworkElement.LanguageProperty.OverrideMetadata(
                typeof(FrameworkElement),
                new FrameworkPropertyMetadata(
                    XmlLanguage.GetLanguage(CultureInfo.CurrentCulture.IetfLanguageTag)));

            // Create splash screen
            Views.SplashScreen splashScreen = null;
            try
            {
                Trace.WriteLine("Application->OnStartup");
                // Relative paths then resolve against the executable's folder rather than the
                // launch folder; LoadOnDemand relies on this when it checks module.Ref with
                // File.Exists.
                Directory.SetCurrentDirectory(Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location));
                base.OnStartup(e);
                // Must run before the handlers below are hooked, because HandleException iterates
                // m_exceptionManager.Policies, which this call creates.
                BootstrapEnterpriseLibrary();

                AppDomain.CurrentDomain.UnhandledException += AppDomainUnhandledException;
                DispatcherUnhandledException += OnDispatcherUnhandledException;

                m_bootstrapper = new Bootstrapper();

                m_bootstrapper.Run();

                // Puts the same ExceptionManager built in BootstrapEnterpriseLibrary into the
                // container so components resolve that instance; it needs the container that Run
                // sets up.
                m_bootstrapper.Container.RegisterInstance(m_exceptionManager);

                // The window stays hidden during view registration and is shown again in the
                // finally block.
                Current.MainWindow.Hide();
                
                // The splash screen is skipped under a debugger; the finally block tests the same
                // condition before closing it.
                if (!Debugger.IsAttached)
                {                    
                    // Create and show splash screen
                    splashScreen = new Views.SplashScreen
                                       {
                                           Owner = Current.MainWindow,
                                           WindowStartupLocation = WindowStartupLocation.CenterOwner
                                       };
                    
                    splashScreen.Show();
                }

                // Wrapping the Unity container lets code that uses ServiceLocator.Current resolve
                // from the same container; it is set before LoadOnDemand so modules can use it
                // while initializing.
                var locater = new UnityServiceLocator(m_bootstrapper.Container);
                ServiceLocator.SetLocatorProvider(() => locater);

                LoadOnDemand();

                var regionManager = m_bootstrapper.Container.Resolve<IRegionManager>();
                // Each call stores a factory, not a view; the view is resolved from the container
                // when Prism fills the region. MainRegion collects LayoutView,
                // TestMethodSelectionView and, further down, LandingScreenView, and the finally
                // block navigates to the last one by name.
                regionManager.RegisterViewWithRegion(RegionNames.MainRegion, () => { return m_bootstrapper.Container.Resolve<LayoutView>(); });
                regionManager.RegisterViewWithRegion(RegionNames.MainRegion, () => { return m_bootstrapper.Container.Resolve<TestMethodSelectionView>(); });
                regionManager.RegisterViewWithRegion(RegionNames.AlignLaserRegion, () => { return m_bootstrapper.Container.Resolve<AlignXLView>(); });
                // The XM60 check only picks the status view, the other-settings tab and the extra
                // views; the product checks below add more views to the same regions.
                if (Bootstrapper.IsXM60Version())
                {
                    regionManager.RegisterViewWithRegion(RegionNames.StatusRegion, () => { return m_bootstrapper.Container.Resolve<XM60StatusView>(); });
                    regionManager.RegisterViewWithRegion(RegionNames.LandingScreenModeRegion, () => { return m_bootstrapper.Container.Resolve<LandingScreenXM60Modes>(); });
                    regionManager.RegisterViewWithRegion(RegionNames.ModifySettingsOtherRegion, () => { return m_bootstrapper.Container.Resolve<XM60OtherSettingsTab>(); });
                    regionManager.RegisterViewWithRegion(RegionNames.TestFlowContentRegion, () => { return m_bootstrapper.Container.Resolve<XM60AlignmentView>(); });
                }
                else
                {
                    regionManager.RegisterViewWithRegion(RegionNames.StatusRegion, () => { return m_bootstrapper.Container.Resolve<XLStatusView>(); });
                    regionManager.RegisterViewWithRegion(RegionNames.ModifySettingsOtherRegion, () => { return m_bootstrapper.Container.Resolve<XLOtherSettingsTab>(); });
                }

                // This check is independent of the XM60 one, so StatusRegion always ends up with
                // two views. For example, XM60 and Lite gives XM60StatusView plus XC30StatusView,
                // and LandingScreenXM60Modes plus LandingScreenLiteModes. Neither version gives
                // XLStatusView plus XC80StatusView, with only LandingScreenModes.
                if (Bootstrapper.IsLiteVersion())
                {
                    regionManager.RegisterViewWithRegion(RegionNames.StatusRegion, () => { return m_bootstrapper.Container.Resolve<XC30StatusView>(); });
                    regionManager.RegisterViewWithRegion(RegionNames.LandingScreenModeRegion, () => { return m_bootstrapper.Container.Resolve<LandingScreenLiteModes>(); });
                }
                else
                {
                    regionManager.RegisterViewWithRegion(RegionNames.StatusRegion, () => { return m_bootstrapper.Container.Resolve<XC80StatusView>(); });
                    regionManager.RegisterViewWithRegion(RegionNames.LandingScreenModeRegion, () => { return m_bootstrapper.Container.Resolve<LandingScreenModes>(); });
                }
                

                // TestDefinitionContentRegion receives these five views in registration order.
                regionManager.RegisterViewWithRegion(
                    RegionNames.TestDefinitionContentRegion, () => { return m_bootstrapper.Container.Resolve<TestInfoView>(); });
                regionManager.RegisterViewWithRegion(
                    RegionNames.TestDefinitionContentRegion, () => { return m_bootstrapper.Container.Resolve<EditMachineAxisDefinitionView>(); });
                regionManager.RegisterViewWithRegion(
                    RegionNames.TestDefinitionContentRegion, () => { return m_bootstrapper.Container.Resolve<TestTargetsView>(); });
                regionManager.RegisterViewWithRegion(
                                    RegionNames.TestDefinitionContentRegion,
                                    () => { return m_bootstrapper.Container.Resolve<TestTriggerParametersView>(); });
                regionManager.RegisterViewWithRegion(
                    RegionNames.TestDefinitionContentRegion, () => { return m_bootstrapper.Container.Resolve<PartProgramView>(); });

                // TestFlowContentRegion holds TestLayoutView and DataCaptureView, plus
                // XM60AlignmentView when the XM60 check passed.
                regionManager.RegisterViewWithRegion(
                    RegionNames.TestFlowContentRegion, () => { return m_bootstrapper.Container.Resolve<TestLayoutView>(); });
                regionManager.RegisterViewWithRegion(
                    RegionNames.TestFlowContentRegion, () => { return m_bootstrapper.Container.Resolve<DataCaptureView>(); });
                regionManager.RegisterViewWithRegion(
                    RegionNames.TestFlowRegion, () => { return m_bootstrapper.Container.Resolve<TestFlowView>(); });
                
                regionManager.RegisterViewWithRegion(
                    RegionNames.MainRegion, () => { return m_bootstrapper.Container.Resolve<LandingScreenView>(); });
                regionManager.RegisterViewWithRegion(
                    RegionNames.DroRegion, () => { return m_bootstrapper.Container.Resolve<DroView>(); });
                
                // The same HamburgerButton type is registered for two regions; each factory
                // resolves its own instance unless the container registers the type with a shared
                // lifetime.
                regionManager.RegisterViewWithRegion(
                    RegionNames.HamburgerButtonRegion, () => { return m_bootstrapper.Container.Resolve<HamburgerButton>(); });
                regionManager.RegisterViewWithRegion(
                    RegionNames.LandingScreenHamburgerButtonRegion, () => { return m_bootstrapper.Container.Resolve<HamburgerButton>(); });
            }
            finally
            {
                // Close splash screen
                if (!Debugger.IsAttached)
                {
                    splashScreen.Close();
                }
                // Runs in the finally block, so the theme is applied from the saved user setting
                // even when view registration throws.
                m_bootstrapper.Container.Resolve<IThemeHandler>().SetTheme(Settings.Default.Theme, true);

                Current.MainWindow.Show();

                // Navigate to the required page.
                m_bootstrapper.Container.Resolve<IRegionManager>().RequestNavigate(RegionNames.MainRegion, "LandingScreenView");
            }
        }

        /// <summary>
        /// Logging is built first because the exception handler below takes Logger.Writer. Both Set
        /// calls pass true, so they throw if a writer or manager is already set, and this method
        /// must run only once.
        /// </summary>
        [SuppressMessage("Microsoft.Reliability", "CA2000:Dispose objects before losing scope")]
        private void BootstrapEnterpriseLibrary()
        {
            // Set up logging
            var config = BuildLoggingConfig();
            Logger.SetLogWriter(new LogWriter(config), true);

            // Set up exception handling
            var entries = new List<ExceptionPolicyEntry>();
            // The only entry is for System.Exception, so every exception type matches it.
            // PostHandlingAction.None means HandleException reports no rethrow. The handler writes
            // a text-formatted entry to the "General" category with event id 100, priority 0 and
            // Error severity.
            entries.Add(new ExceptionPolicyEntry(
                typeof(Exception),
                PostHandlingAction.None,
                new IExceptionHandler[]
                {
                    new LoggingExceptionHandler(
                        "General",
                        100,
                        TraceEventType.Error,
                        "Enterprise Library Exception Handling",
                        0,
                        typeof(TextExceptionFormatter),
                        Logger.Writer)
                }));

            // A single policy, "Default Policy", is defined, so the loop in HandleException runs
            // once.
            List<ExceptionPolicyDefinition> policies = new List<ExceptionPolicyDefinition>
            {
                new ExceptionPolicyDefinition("Default Policy", entries)
            };
            m_exceptionManager = new ExceptionManager(policies);
            ExceptionPolicy.SetExceptionManager(m_exceptionManager, true);
        }

        [SuppressMessage("Microsoft.Reliability", "CA2000:Dispose objects before losing scope")]
        private static LoggingConfiguration BuildLoggingConfig()
        {
            // Entries go to the local machine's Application event log, under a source named by the
            // application title resource.
            var listener = new FormattedEventLogTraceListener(new EventLog("Application", ".", Jalvifen.Properties.Resources.ApplicationTitle));

            var loggingConfig = new LoggingConfiguration();
            // The "General" source matches the category used by the exception handler;
            // SourceLevels.All passes every severity, and true turns on auto-flush.
            loggingConfig.AddLogSource("General", SourceLevels.All, true).AddTraceListener(listener);

            // Failures inside the logging block itself go to the same event log listener.
            loggingConfig.SpecialSources.LoggingErrorsAndWarnings.AddTraceListener(listener);

            return loggingConfig;
        }

        private void OnDispatcherUnhandledException(object sender, System.Windows.Threading.DispatcherUnhandledExceptionEventArgs e)
        {
            HandleException(e.Exception);
        }

        private void AppDomainUnhandledException(object sender, UnhandledExceptionEventArgs e)
        {
            // ExceptionObject need not be an Exception; in that case the cast yields null, and
            // HandleException returns without doing anything.
            HandleException(e.ExceptionObject as Exception);
        }

        private void HandleException(Exception ex)
        {
            if (ex == null)
            {
                return;
            }

            // The raw message and stack trace are shown before logging, so they are visible even
            // if a policy fails to log.
            MessageBox.Show(ex.Message + "\n" + ex.StackTrace);

            foreach (ExceptionPolicyDefinition policy in m_exceptionManager.Policies)
            {
                ExceptionPolicy.HandleException(ex, policy.PolicyName);
            }

            // After the generic message the process ends with exit code 1. Environment.Exit does
            // not return, so the dispatcher exception is never marked handled.
            MessageBox.Show(Jalvifen.Properties.Resources.UnhandledExceptionText, Jalvifen.Properties.Resources.UnhandledExceptionCaption);
            Environment.Exit(1);
        }

        #endregion

        #region Methods

        /// <summary>
        ///     The closing of the application
        /// </summary>
        /// <param name="e">
        ///     The exit event args
        /// </param>
        protected override void OnExit(ExitEventArgs e)
        {
            // Settings are saved before base.OnExit raises the Exit event, and the container is
            // disposed last so its disposable instances outlive both.
            Settings.Default.Save();
            base.OnExit(e);
            m_bootstrapper.Container.Dispose();
        }

        [SuppressMessage("Microsoft.Design", "CA1031:DoNotCatchGeneralExceptionTypes")]
        private void LoadOnDemand()
        {
            // Only modules marked OnDemand whose Ref file exists in the working directory are
            // initialized. A module that throws is silently skipped, so one bad module neither
            // stops the others nor aborts startup.
            var moduleInitializer = m_bootstrapper.Container.Resolve<IModuleInitializer>();
            var moduleCatalog = m_bootstrapper.Container.Resolve<IModuleCatalog>();
            foreach (ModuleInfo module in moduleCatalog.Modules)
            {
                if (module.InitializationMode == InitializationMode.OnDemand 
                    && File.Exists(module.Ref))
                {
                    try
                    {
                        moduleInitializer.Initialize(module);
                    }
                    catch
                    {
                    }
                }
            }
        }

        #endregion
    }
}
