/*
 * A WiX managed bootstrapper that finds out whether the bundle's package is installed. For an
 * install it shows a registration view, and for repair or uninstall it shows an option view. It
 * then plans and applies the chosen action while a progress view tracks it. Run starts detection
 * through Initialise, blocks in the WPF dispatcher until shutdown, and passes the recorded result
 * to Engine.Quit. Engine callbacks for detect, plan, cache, execute and apply arrive as events and
 * post view work to the dispatcher captured in Run. Command-line switches and the analytics
 * choice, gathered before planning, decide each MSI feature's state.
 */
using BootstrapperResult = Microsoft.Tools.WindowsInstallerXml.Bootstrapper.Result;

namespace CustomMBA
{
    using CustomMBA.Model;
    using CustomMBA.Properties;
    using CustomMBA.ViewModels;
    using CustomMBA.Views;
    using Meltazo.Calibration.Valrevia.Installer.Bootstrapper.Model;
    using Meltazo.Calibration.Valrevia.Installer.Bootstrapper.ViewModels;
    using Meltazo.Calibration.Valrevia.Installer.Bootstrapper.Views;
    using Microsoft.Tools.WindowsInstallerXml.Bootstrapper;
    using System;
    using System.Globalization;
    using System.Linq;
    using System.Threading;
    using System.Windows;
    using System.Windows.Forms;
    using System.Windows.Threading;
    using MsgBox = System.Windows.MessageBox;
    using MsgBoxResult = System.Windows.MessageBoxResult;

    internal class CustomBA : BootstrapperApplication
    {
        /// <summary>
        /// Shared with the progress and completion view models; holds the launch action chosen by
        /// detection or by the user, and the culture code.
        /// </summary>
        private InstallerModel m_model;
        /// <summary>
        /// While false, DetectInstalledPackage sets the model's action from the detected package
        /// state.
        /// </summary>
        private bool m_alreadyInstalled;
        /// <summary>
        /// The three flags start from the /lite, /xm60 and /xl80 switches; when none is set the run
        /// counts as manual, and the registration view's choices fill in the XM60 and XL80 flags.
        /// </summary>
        private bool m_liteInstall;
        private bool m_xm60Install;
        private bool m_xl80Install;

        /// <summary>
        /// Created only for passive or full display; in other modes it stays null and no view is
        /// shown.
        /// </summary>
        private MainView m_shell;
        private MainViewModel m_shellVM;
        /// <summary>
        /// Dispatcher of the thread that called Run; every view is built through it, and shutting
        /// it down lets Run continue to Engine.Quit.
        /// </summary>
        private Dispatcher m_bootstrapperDispatcher;
        /// <summary>
        /// Assigned inside a dispatched action, so engine progress handlers can run before it
        /// exists and must check it for null.
        /// </summary>
        private ProgressWindowVM m_progressVm;
        private RegistrationVM m_registrationVm;
        /// <summary>
        /// Execute and cache percentages, each 0 to 100, are averaged into the overall progress;
        /// for example cache 100 and execute 40 give 70.
        /// </summary>
        private int m_executeProgress;
        private int m_cacheProgress;
        /// <summary>
        /// Status from a failed plan or from apply completion, handed to Engine.Quit when Run
        /// returns.
        /// </summary>
        private int m_finalResult;
        /// <summary>
        /// Set by a stored registration opt-in or by a feature selection change, and read when the
        /// analytics feature is planned.
        /// </summary>
        private bool m_analyticsAccepted;

        #region properties

        /// <summary>
        /// Gets a value indicating whether the bootstrapper has been cancelled. 
        /// </summary>
        /// <value>
        /// <c>true</c> if the bootstrapper has been cancelled; otherwise, <c>false</c>.
        /// </value>
        public bool IsCancelled
        {
            // Without a registration view (repair or uninstall), only the progress view can
            // carry a cancel.
            get
            {
                if (m_registrationVm == null)
                    return m_progressVm != null && m_progressVm.IsCanceled;

                if (m_progressVm == null)
                    return m_registrationVm.IsCancelled;

                // When both view models exist, a cancel on either one counts.
                return m_registrationVm.IsCancelled || m_progressVm.IsCanceled;
            }
        }

        /// <summary>
        /// True if user manually decides to either install/or uninstall/or repair
        /// </summary>
        private bool IsManualInstall
        {
            // No install switch means the user chooses, so vm_InstallExecute takes the XL80 and
            // XM60 choices from the view.
            get { return !m_xl80Install && !m_xm60Install && !m_liteInstall; }
        }
        #endregion

        public CustomBA()
        {
            m_model = new InstallerModel();
        }

        protected override void Run()
        {
            Engine.Log(LogLevel.Verbose, "Launching custom Bootstrapper UX");

            // Resources then load in the user's regional culture, and ShowFirstScreen later stores
            // this culture's LCID in the model.
            Thread.CurrentThread.CurrentUICulture = CultureInfo.CurrentCulture;

            // Captured first so that later engine callbacks can post UI work to this thread.
            m_bootstrapperDispatcher = Dispatcher.CurrentDispatcher;

            // Engine.Detect inside Initialise returns without waiting, and its callbacks post
            // views that are only processed once Dispatcher.Run below is pumping.
            Initialise();
            // Launch the App 
            Dispatcher.Run();
            // Reached only after the dispatcher is shut down, so the engine quits once the window
            // has closed, with the recorded result code.
            Engine.Quit(m_finalResult);
        }

        /// <summary>
        /// Apply bootstrapper level options
        /// </summary>
        private void Initialise()
        {
            // Handlers are attached before Engine.Detect so that no detect callback is missed;
            // PlanMsiFeature is attached only when an install is planned.
            DetectPackageComplete += m_bootstrapper_DetectPackageComplete;
            DetectRelatedBundle += CustomBA_DetectRelatedBundle;
            DetectComplete += m_bootstrapper_DetectComplete;
            ApplyComplete += m_bootstrapper_ApplyComplete;
            PlanComplete += m_bootstrapper_PlanComplete;
            Progress += CustomBA_Progress;
            ExecuteMsiMessage += CustomBA_ExecuteMsiMessage;
            ExecuteProgress += CustomBA_ExecuteProgress;
            CacheAcquireProgress += CustomBA_CacheAcquireProgress;
            CacheComplete += CustomBA_CacheComplete;
            Error += CustomBA_Error;

            // Switches must match exactly apart from case, so "/LITE" counts but "-lite" does not;
            // more than one may be given.
            string[] arguments = this.Command.GetCommandLineArgs();
            if (arguments.Contains("/lite", StringComparer.OrdinalIgnoreCase))
            {
                m_liteInstall = true;
            }

            if (arguments.Contains("/xm60", StringComparer.OrdinalIgnoreCase))
            {
                m_xm60Install = true;
            }

            if (arguments.Contains("/xl80", StringComparer.OrdinalIgnoreCase))
            {
                m_xl80Install = true;
            }

            // Results come back through DetectRelatedBundle, then DetectPackageComplete for each
            // package, then DetectComplete.
            Engine.Detect();

            // Only passive and full display get a window; in any other mode m_shell stays null and
            // DetectComplete plans directly.
            if (this.Command.Display == Display.Passive || this.Command.Display == Display.Full)
            {
                // Prepare main window
                m_shell = new MainView();
                m_shellVM = new MainViewModel();
                m_shell.DataContext = m_shellVM;
                // Closing the window stops the dispatcher, which lets Run reach Engine.Quit.
                m_shell.Closed += (sender, e) => m_bootstrapperDispatcher.InvokeShutdown();
                m_shell.Show();
            }
        }

        /// <summary>
        /// Decides the state of each MSI feature in the package.
        /// </summary>
        /// <param name="sender">The sender.</param>
        /// <param name="e"><see cref="PlanMsiFeatureEventArgs">Data for the event.</see></param>
        private void CustomBA_PlanMsiFeature(object sender, PlanMsiFeatureEventArgs e)
        {
            // Feature ids are compared exactly. The four named features follow their flags, and
            // any other feature is always installed locally; for example /xm60 alone gives XM60
            // Local, Lite and XL80 Absent, and analytics only if it was accepted.
            if (e.FeatureId == "Jalvifen_Analytics")
            {
                e.State = m_analyticsAccepted ? FeatureState.Local : FeatureState.Absent;
            }
            else if (e.FeatureId == "Jalvifen_Lite")
            {
                e.State = m_liteInstall ? FeatureState.Local : FeatureState.Absent;
            }
            else if (e.FeatureId == "Jalvifen_XM60")
            {
                e.State = m_xm60Install ? FeatureState.Local : FeatureState.Absent;
            }
            else if (e.FeatureId == "Jalvifen_XL80")
            {
                e.State = m_xl80Install ? FeatureState.Local : FeatureState.Absent;
            }
            else
            {
                e.State = FeatureState.Local;
            }
        }

        /// <summary>
        /// On BA Error event, cancel the setup.
        /// </summary>
        /// <param name="sender">The sender.</param>
        /// <param name="e">Event data.</param>
        private void CustomBA_Error(object sender, ErrorEventArgs e)
        {
            // The message box blocks while the lock is held, so the progress handlers, which lock
            // the same object, wait until it is dismissed.
            lock (this)
            {
                System.Windows.Forms.MessageBox.Show(Resources.MB_Cancelling);
                // Cancel tells the engine to stop instead of retrying or ignoring the error.
                e.Result = BootstrapperResult.Cancel;
            }
        }

        /// <summary>
        /// Stops the setup when a newer version is already installed.
        /// </summary>
        /// <param name="sender">The sender.</param>
        /// <param name="e">Event data.</param>
        void CustomBA_DetectRelatedBundle(object sender, DetectRelatedBundleEventArgs e)
        {
            // A related bundle with a newer version reports Downgrade. The message is shown only
            // in window modes, and shutting down the dispatcher lets Run end with Engine.Quit.
            if (e.Operation == RelatedOperation.Downgrade)
            {       // not possible even with force, so stop here
                Engine.CloseSplashScreen();
                if (this.Command.Display == Display.Passive || this.Command.Display == Display.Full)
                    MsgBox.Show(Resources.MB_DowngradeWarning);
                e.Result = BootstrapperResult.Cancel;
                m_bootstrapperDispatcher.InvokeShutdown();
            }
        }

        /// <summary>
        /// Maps the state of package p to the model's action: absent or superseded gives Install,
        /// present or cached gives Uninstall, and anything else gives Unknown. Other package ids
        /// leave the action unchanged, and LaunchFirstView treats every action except Install as
        /// repair or uninstall.
        /// </summary>
        private void DetectInstalledPackage(DetectPackageCompleteEventArgs e, string p)
        {
            if (e.PackageId == p && !m_alreadyInstalled)
            {
                if (e.State == PackageState.Absent || e.State == PackageState.Superseded)
                {
                    m_model.Action = LaunchAction.Install;
                }
                else if (e.State == PackageState.Present || e.State == PackageState.Cached)
                {
                    m_model.Action = LaunchAction.Uninstall;
                }
                else
                {
                    m_model.Action = LaunchAction.Unknown;
                }
            }
        }

        /// <summary>
        /// Present the first view to the user based on the action determined in the Detect.
        /// </summary>
        private void ShowFirstScreen()
        {
            try
            {
                Engine.Log(LogLevel.Error, "[XCAL] Current culture set to : " + Thread.CurrentThread.CurrentUICulture.ToString());
                // The culture's LCID is stored in the model before the first view is chosen.
                this.LaunchFirstView(Thread.CurrentThread.CurrentUICulture.LCID);
            }
            catch (Exception ex)
            {
                System.Windows.Forms.MessageBox.Show(ex.Message ?? string.Empty);
            }
        }

        /// <summary>
        /// Method for showing first UX page
        /// </summary>
        private void ShowUninstallRepair()
        {
            // Posted to the dispatcher so that the view is built on the window's thread, whichever
            // thread calls this method.
            m_bootstrapperDispatcher.BeginInvoke(new Action(() =>
            {
                // The option view model gets the shell and the engine; its events lead to repair
                // planning, uninstall planning or shutdown.
                OptionSelectionVM vm = new OptionSelectionVM(m_shell, this.Engine);
                vm.RepairExecute += vm_RepairExecute;
                vm.CloseRequest += vm_CloseRequest;
                vm.UninstallExecute += vm_UninstallExecute;
                // Prepare and wire option selection view 
                OptionSelection view = new OptionSelection();
                // The splash screen closes only once this view has loaded.
                view.Loaded += UninstallRepairView_Loaded;
                view.DataContext = vm;
                m_shell.ShowView(view);
            }));
        }

        void vm_CloseRequest(object sender, EventArgs e)
        {
            m_bootstrapperDispatcher.InvokeShutdown();
        }

        /// <summary>
        /// Method for showing registration view
        /// </summary>
        private void ShowRegistrationView()
        {
            m_bootstrapperDispatcher.BeginInvoke(new Action(() =>
            {
                // Tells the registration view model whether any install switch was given.
                m_registrationVm = new RegistrationVM() { IsManualInstall = IsManualInstall };
                // A stored opt-in of true accepts analytics in advance; false or no value leaves
                // the flag as it is, and later FeatureSelectionChanged events can still change it.
                if (m_registrationVm.RipOptIn.HasValue)
                {
                    if (m_registrationVm.RipOptIn.Value)
                    {
                        m_analyticsAccepted = true;
                    }
                }
                m_registrationVm.FeedbackMessage += vm_FeedbackMessage;
                m_registrationVm.FeatureSelectionChanged += vm_FeatureSelectionChanged;
                m_registrationVm.ExitInitiated += registrationVM_ExitInitiated;
                m_registrationVm.InstallExecute += vm_InstallExecute;
                RegistrationView view = new RegistrationView();
                view.DataContext = m_registrationVm;
                view.Loaded += RegistrationView_Loaded;
                m_shell.ShowView(view);
            }));
        }

        void vm_FeatureSelectionChanged(object sender, FeatureSelectionChangedArgs args)
        {
            // Only the "Analytics" name has an effect; the choice is applied when the
            // Jalvifen_Analytics feature is planned.
            if (args.FeatureName == "Analytics")
            {
                m_analyticsAccepted = args.Install;
            }
        }

        void vm_FeedbackMessage(object sender, InstallerViewMessageArgs args)
        {
            // Failures are logged at error level and other messages at debug level; an exception's
            // message goes in as a separate entry.
            LogLevel level = LogLevel.Debug;
            if (args.Failure)
                level = LogLevel.Error;

            Engine.Log(level, args.Message);
            if (args.Exception != null)
                Engine.Log(level, args.Exception.Message);

            // A failure shows the message, quits the engine with -1 and closes the window, and
            // closing the window also shuts down the dispatcher through its Closed handler.
            if (args.Failure)
            {
                System.Windows.Forms.MessageBox.Show(args.Message);
                Engine.Quit(-1);
                m_shell.Close();
            }

        }

        void UninstallRepairView_Loaded(object sender, RoutedEventArgs e)
        {
            Engine.CloseSplashScreen();
            e.Handled = true;
        }

        void RegistrationView_Loaded(object sender, RoutedEventArgs e)
        {
            Engine.CloseSplashScreen();
            e.Handled = true;
        }

        /// <summary>
        /// Methoed for showing progress window during Apply
        /// </summary>
        /// <param name="message">Optional initial message</param>
        private void ShowProgressWindow(string message)
        {
            // The progress view model is replaced only when this action runs, so until then
            // m_progressVm may be null or still point to an earlier one.
            m_bootstrapperDispatcher.BeginInvoke(new Action(() =>
            {
                // Prepare and wire progress view
                m_progressVm = new ProgressWindowVM(m_model);
                m_progressVm.ExitInitiated += vm_ExitInitiated; ;
                ProgressWindow view = new ProgressWindow();
                view.DataContext = m_progressVm;
                // Starts with the given message; each MSI message during execution replaces it.
                m_progressVm.Title = message;
                m_shell.ShowView(view);
            }));
        }

        /// <summary>
        /// Install leads to the registration view; Uninstall, Unknown and every other action lead
        /// to the repair and uninstall options. Exceptions are shown in a message box instead of
        /// being passed up into the engine callback.
        /// </summary>
        void LaunchFirstView(int code)
        {
            m_model.Culture = code;
            try
            {
                if (m_model.Action == LaunchAction.Install)
                {
                    ShowRegistrationView();
                }
                else
                {
                    ShowUninstallRepair();
                }
            }
            catch (Exception ex)
            {
                System.Windows.Forms.MessageBox.Show(ex.Message ?? string.Empty);
            }
        }

        #region VM Events

        void vm_RepairExecute(object sender, EventArgs e)
        {
            // Stored in the model, which the progress and completion views share, before planning
            // begins.
            m_model.Action = LaunchAction.Repair;
            Engine.Plan(LaunchAction.Repair);
            ShowProgressWindow(string.Empty);
        }

        void vm_InstallExecute(object sender, InstallExecuteEventArgs e)
        {
            // With no switch, the view's XL80 and XM60 choices replace the flags and Lite stays
            // off; with a switch, the view's choices are ignored.
            if (IsManualInstall)
            {
                m_xl80Install = e.InstallXL80;
                m_xm60Install = e.InstallXM60;
            }

            try
            {
                ShowProgressWindow(string.Empty);
                // The feature handler is attached just before planning so that the flags set above
                // decide each feature's state.
                PlanMsiFeature += CustomBA_PlanMsiFeature;
                Engine.Plan(LaunchAction.Install);
            }
            catch (Exception ex)
            {
                System.Windows.Forms.MessageBox.Show(ex.Message ?? string.Empty);
            }
        }

        void vm_UninstallExecute(object sender, EventArgs e)
        {
            Engine.Plan(LaunchAction.Uninstall);
            ShowProgressWindow(string.Empty);
        }

        void vm_ExitInitiated(object sender, EventArgs e)
        {
            m_bootstrapperDispatcher.InvokeShutdown();
        }

        void registrationVM_ExitInitiated(object sender, EventArgs e)
        {
            try
            {
                ShowProgressWindow(Resources.MB_Cancelling);
                // Posted after ShowProgressWindow's action at the same priority, so it runs after
                // m_progressVm has been created.
                m_bootstrapperDispatcher.BeginInvoke(new Action(() =>
                {
                    m_progressVm.IsCanceled = true;
                }));
                // An install is still planned, but IsCancelled now makes the cache, execute and
                // progress handlers answer Cancel.
                PlanMsiFeature += CustomBA_PlanMsiFeature;
                Engine.Plan(LaunchAction.Install);
            }
            catch (Exception ex)
            {
                System.Windows.Forms.MessageBox.Show(ex.Message ?? string.Empty);
            }
        }

        void acVM_ExitInitiated(object sender, ApplyCompletedEventArgs e)
        {
            lock (this)
                m_bootstrapperDispatcher.InvokeShutdown();
        }

        void m_shell_Closed(object sender, EventArgs e)
        {
            m_bootstrapperDispatcher.InvokeShutdown();
        }

        #endregion

        #region BA Events

        private void CustomBA_CacheComplete(object sender, CacheCompleteEventArgs e)
        {
            lock (this)
            {
                m_cacheProgress = 100;
                if (m_progressVm != null)
                    m_progressVm.Progress = (m_cacheProgress + m_executeProgress) / ((m_model.Action == LaunchAction.Layout) ? 1 : 2);
            }
        }

        private void CustomBA_CacheAcquireProgress(object sender, CacheAcquireProgressEventArgs e)
        {
            lock (this)
            {
                m_cacheProgress = e.OverallPercentage;
                if (m_progressVm != null)
                    m_progressVm.Progress = (m_cacheProgress + m_executeProgress) / ((m_model.Action == LaunchAction.Layout) ? 1 : 2);
                // Answering Cancel is how a user's cancel reaches the engine during caching.
                e.Result = IsCancelled ? BootstrapperResult.Cancel : BootstrapperResult.Ok;
            }
        }

        private void CustomBA_ExecuteProgress(object sender, ExecuteProgressEventArgs e)
        {
            lock (this)
            {
                m_executeProgress = e.OverallPercentage;
                // Always averaged over both phases; for example cache 100 and execute 50 give 75.
                int overallProgress = (m_cacheProgress + m_executeProgress) / 2;
                if (m_progressVm != null)
                    m_progressVm.Progress = overallProgress;
                // An embedded bundle sends both the current package's percentage and the overall
                // one to its parent engine.
                if (this.Command.Display == Display.Embedded)
                {
                    this.Engine.SendEmbeddedProgress(e.ProgressPercentage, overallProgress);
                }

                e.Result = IsCancelled ? BootstrapperResult.Cancel : BootstrapperResult.Ok;
            }
        }

        private void CustomBA_ExecuteMsiMessage(object sender, ExecuteMsiMessageEventArgs e)
        {
            lock (this)
            {
                // Each MSI message replaces the progress title.
                if (m_progressVm != null)
                    m_progressVm.Title = e.Message;
                e.Result = IsCancelled ? BootstrapperResult.Cancel : BootstrapperResult.Ok;
            }
        }

        private void CustomBA_Progress(object sender, ProgressEventArgs e)
        {
            lock (this)
                e.Result = IsCancelled ? BootstrapperResult.Cancel : BootstrapperResult.Ok;
        }

        void m_bootstrapper_PlanComplete(object sender, PlanCompleteEventArgs e)
        {
            Engine.Log(LogLevel.Standard, string.Format("Bootstrapper->PlanComplete: Status {0}", e.Status));

            // Non-negative HRESULTs count as success; on failure nothing is applied and the run
            // ends with the failure recorded.
            if (e.Status >= 0)  // HResult.S_OK
            {
                // IntPtr.Zero passes no parent window handle to the engine.
                Engine.Apply(IntPtr.Zero);
            }
            else
            {
                m_finalResult = e.Status;
                m_bootstrapperDispatcher.InvokeShutdown();
            }
        }

        void m_bootstrapper_DetectComplete(object sender, DetectCompleteEventArgs e)
        {
            Engine.Log(LogLevel.Standard, string.Format("Bootstrapper->Detect complete: Status {0}", e.Status));

            // Auto-remove uninstall mode.
            if (LaunchAction.Uninstall == this.Command.Action)
            {
                // Passive and full uninstalls fall through to the first screen instead.
                if (this.Command.Display == Display.Embedded)
                {
                    Engine.Log(LogLevel.Verbose, "Invoking automatic plan for uninstall");
                    Engine.Plan(LaunchAction.Uninstall);
                    return;
                }
            }

            // Without a window there is no view to show, so the requested action is planned directly.
            if (this.Command.Display != Display.Passive && this.Command.Display != Display.Full)
            {
                Engine.Log(LogLevel.Verbose, "Invoking automatic plan without a window");
                // Only an install attaches the feature handler; other actions leave feature states
                // to the engine.
                if (this.Command.Action == LaunchAction.Install)
                    PlanMsiFeature += CustomBA_PlanMsiFeature;
                Engine.Plan(this.Command.Action);
                return;
            }

            // Reached only in passive or full display, where m_shell exists.
            this.ShowFirstScreen();
        }

        /// <summary>
        /// Only the package with the given id changes the model's action; every other package
        /// passes through without effect.
        /// </summary>
        void m_bootstrapper_DetectPackageComplete(object sender, DetectPackageCompleteEventArgs e)
        {
            // Note the PackageId from Wix
            this.DetectInstalledPackage(e, "XCalDC1033");
        }

        void m_bootstrapper_ApplyComplete(object sender, ApplyCompleteEventArgs e)
        {
            // Kept whatever happens next, so that Run quits with the apply status.
            m_finalResult = e.Status;
            // Only passive and full runs have a window to ask in.
            if ((e.Restart == ApplyRestart.RestartRequired || e.Restart == ApplyRestart.RestartInitiated)
                && (this.Command.Display == Display.Passive || this.Command.Display == Display.Full))
            {
                // Wait blocks this callback until the user answers, so Restart is set on e.Result
                // before the handler returns to the engine; the shell closes either way.
                m_bootstrapperDispatcher.BeginInvoke(new Action(() =>
                {
                    Engine.Log(LogLevel.Verbose, "Programatically restarting..");
                    MsgBoxResult result = MsgBox.Show(m_shell, Resources.MB_RestartSystemNotice, Resources.MB_Restart, MessageBoxButton.OKCancel);
                    if (result == MsgBoxResult.OK)
                    {
                        e.Result = BootstrapperResult.Restart;
                    }

                    m_shell.Close();
                })).Wait();
            }

            // Once a restart is accepted nothing more is shown, because the window is already
            // closing.
            if (e.Result != BootstrapperResult.Restart)
            {
                // Passive closes the window; display modes other than passive or full wait two
                // seconds and then stop the dispatcher; full shows the completion view.
                if (this.Command.Display == Display.Passive)
                {
                    Engine.Log(LogLevel.Verbose, "Automatically closing the window for non-interactive install");
                    m_bootstrapperDispatcher.BeginInvoke(new Action(() =>
                    {
                        m_shell.Close();
                    }));
                }
                else if (this.Command.Display != Display.Full)
                {
                    m_bootstrapperDispatcher.BeginInvoke(new Action(() =>
                    {
                        // The two-second sleep runs on the dispatcher thread before shutdown.
                        System.Threading.Thread.Sleep(2000);
                        m_bootstrapperDispatcher.InvokeShutdown();
                    }));
                }
                else if (Hresult.Succeeded(e.Status))
                {
                    // A full-display success shows the completion view, and its exit event stops
                    // the dispatcher.
                    Engine.Log(LogLevel.Verbose, "Automatically closing the window since apply is successful.");
                    m_bootstrapperDispatcher.BeginInvoke(new Action(() =>
                    {
                        ApplyCompleteVM vm = new ApplyCompleteVM(m_model, e);
                        vm.ExitInitiated += acVM_ExitInitiated;
                        ApplyCompleteView view = new ApplyCompleteView();
                        view.DataContext = vm;
                        m_shell.ShowView(view);
                    }));
                }
                else if (this.IsCancelled && !Hresult.Succeeded(e.Status))
                {
                    // A failed apply after a cancel answers Cancel and shows the same completion
                    // view.
                    if (IsCancelled)
                    {
                        e.Result = BootstrapperResult.Cancel;
                    }

                    Engine.Log(LogLevel.Verbose, "cancelled successfull.");
                    m_bootstrapperDispatcher.BeginInvoke(new Action(() =>
                    {
                        ApplyCompleteVM vm = new ApplyCompleteVM(m_model, e);
                        vm.ExitInitiated += acVM_ExitInitiated;
                        ApplyCompleteView view = new ApplyCompleteView();
                        view.DataContext = vm;
                        m_shell.ShowView(view);
                    }));
                }
                else if (!Hresult.Succeeded(e.Status))
                {
                    // Any other failure answers Error and shows the completion view with the
                    // failed status.
                    e.Result = BootstrapperResult.Error;
                    Engine.Log(LogLevel.Verbose, "Chained (or pre-req) installation failed");
                    m_bootstrapperDispatcher.BeginInvoke(new Action(() =>
                    {
                        ApplyCompleteVM vm = new ApplyCompleteVM(m_model, e);
                        vm.ExitInitiated += acVM_ExitInitiated;
                        ApplyCompleteView view = new ApplyCompleteView();
                        view.DataContext = vm;
                        m_shell.ShowView(view);
                    }));
                }
            }
        }

        #endregion
    }
}
