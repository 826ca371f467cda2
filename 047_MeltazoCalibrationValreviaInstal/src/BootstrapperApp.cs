/*
 * Drives a WiX Burn bootstrapper through detect, plan, apply and completion, with WPF views in
 * Full and Passive display modes and no windows otherwise. Run captures the UI dispatcher, and
 * engine callbacks post view changes to it with BeginInvoke. Detection sets the model action from
 * one package's state. DetectComplete then either plans at once in silent runs or shows the
 * licence or option view, whose events call Engine.Plan, and PlanComplete starts Apply. Cache and
 * execute callbacks share progress fields under one lock and answer Cancel once the progress view
 * model reports cancellation. Shutting down the dispatcher lets Run quit the engine with the
 * stored result code.
 */
using System;
using System.Windows;
using System.Threading;
using Microsoft.Tools.WindowsInstallerXml;
using Microsoft.Tools.WindowsInstallerXml.Bootstrapper;
using Meltazo.Calibration.Valrevia.Installer.Bootstrapper.Model;
using Meltazo.Calibration.Valrevia.Installer.Bootstrapper.Properties;
using operation = Microsoft.Tools.WindowsInstallerXml.Bootstrapper.RelatedOperation;
using Meltazo.Calibration.Valrevia.Installer.Bootstrapper.ViewModels;
using Meltazo.Calibration.Valrevia.Installer.Bootstrapper.Views;
using WF = System.Windows.Forms;
using System.Windows.Threading;

namespace Meltazo.Calibration.Valrevia.Installer.Bootstrapper
{
    /// <summary>
    /// Lonsbrough Bootstrapper Custom WiX BootstrapperApplication.
    /// </summary>
    public class BootstrapperApp : BootstrapperApplication
    {
        /// <summary>
        /// Guard read by DetectInstalledPackage; while it is false, the detected state of the
        /// watched package decides m_model.Action.
        /// </summary>
        private bool m_alreadyInstalled;
        /// <summary>
        /// UI-thread dispatcher captured in Run; callbacks post view work to it, and InvokeShutdown
        /// on it ends Dispatcher.Run.
        /// </summary>
        private Dispatcher m_bootstrapperDispatcher;
        /// <summary>
        /// Latest cache percentage, 0 to 100, combined with m_executeProgress into one bar value
        /// under m_semaphore.
        /// </summary>
        private int m_cacheProgress;
        /// <summary>
        /// Snapshot of Command taken in DetectComplete; RunningInSilentMode reads it, so that
        /// property needs DetectComplete to have run first.
        /// </summary>
        private Command m_command;
        private int m_executeProgress;
        /// <summary>
        /// HRESULT handed to Engine.Quit once Dispatcher.Run returns; set by ApplyComplete or by
        /// failed planning.
        /// </summary>
        private int m_finalResult;
        private InstallerModel m_model;
        /// <summary>
        /// Created by ShowProgressWindow in UI runs and by DetectComplete in silent runs; the
        /// progress, message and error handlers read its IsCanceled flag to answer the engine.
        /// </summary>
        private ProgressWindowVM m_progressVm;
        private MainView m_shell;
        private MainViewModel m_shellVM;
        /// <summary>
        /// Plain lock object shared by the callbacks that touch progress state and by shutdown
        /// requests.
        /// </summary>
        private object m_semaphore = new object();

        public BootstrapperApp()
        {
            m_model = new InstallerModel();
        }

        public bool Canceled { get; set; }

        /// <summary>
        /// True for every display mode other than Full and Passive, which are the only modes that
        /// get a window here.
        /// </summary>
        public bool RunningInSilentMode
        {
            get { return (m_command.Display != Display.Full) && (m_command.Display != Display.Passive); }
        }

        /// <summary>
        /// Run owns the UI thread: it keeps the dispatcher for cross-thread posts, blocks in
        /// Dispatcher.Run until some handler calls InvokeShutdown, and then quits with the recorded
        /// result code.
        /// </summary>
        protected override void Run()
        {
            Engine.Log(LogLevel.Verbose, "Launching custom Bootstrapper UX");
            m_bootstrapperDispatcher = Dispatcher.CurrentDispatcher;
            Initialise();
            // Returns only after InvokeShutdown on this dispatcher, so the quit below waits for
            // the UI to finish.
            Dispatcher.Run();
            Engine.Quit(m_finalResult);
        }

        /// <summary>
        /// Raised by the completion view model; ending the loop lets Run quit with m_finalResult.
        /// </summary>
        private void AcVM_ExitInitiated(object sender, ApplyCompletedEventArgs e)
        {
            lock (m_semaphore)
            {
                m_bootstrapperDispatcher.InvokeShutdown();
            }
        }

        private void Bootstrapper_ApplyComplete(object sender, ApplyCompleteEventArgs e)
        {
            System.Windows.MessageBoxResult mbr;
            // The apply HRESULT becomes the code Run later passes to Engine.Quit.
            m_finalResult = e.Status;

            // In full and passive runs both restart outcomes ask the user on the UI thread and block
            // with Wait(), so e.Result is final before the checks below read it. Restart is set only
            // when the user presses OK.
            if ((e.Restart == ApplyRestart.RestartRequired || e.Restart == ApplyRestart.RestartInitiated) && !RunningInSilentMode)
            {
                m_bootstrapperDispatcher.BeginInvoke((System.Action)(() =>
                {
                    Engine.Log(LogLevel.Verbose, "Programmatically restarting..");
                    mbr = System.Windows.MessageBox.Show(m_shell, Resources.MB_RestartSystemNotice, Resources.MB_Restart);
                    if (mbr == System.Windows.MessageBoxResult.OK) e.Result = Result.Restart;
                    // The window closes whichever button was pressed, and its Closed handler ends
                    // the dispatcher loop.
                    m_shell.Close();
                    return;
                })).Wait();
            }

            // A Restart answer from the dialog skips every branch below, so the engine receives
            // Restart as the result.
            if (e.Result != Result.Restart)
            {
                // Passive closes the window, the other non-Full modes end the loop directly, and
                // Full shows a completion view picked by status.
                if (Display.Full != Command.Display)
                {
                    if (Display.Passive == Command.Display)
                    {
                        Engine.Log(LogLevel.Verbose, "Automatically closing the window for non-interactive install");
                        m_bootstrapperDispatcher.BeginInvoke((System.Action)(() =>
                        {
                            m_shell.Close();
                            return;
                        }));
                    }
                    else
                    {
                        // No window exists in these modes, so the loop is ended directly; the UI
                        // thread is held for 2000 ms first.
                        m_bootstrapperDispatcher.BeginInvoke((System.Action)(() =>
                        {
                            // Hack to allow for restart message to display
                            Thread.Sleep(2000);
                            m_bootstrapperDispatcher.InvokeShutdown();
                            return;
                        }));
                    }
                }
                else
                {
                    // A succeeding HRESULT in Full mode shows the completion view, whose exit
                    // event shuts the loop down.
                    if (Hresult.Succeeded(e.Status))
                    {
                        Engine.Log(LogLevel.Verbose, "Automatically closing the window since apply is successful.");
                        m_bootstrapperDispatcher.BeginInvoke((System.Action)(() =>
                        {
                            var vm = new ApplyCompleteVM(m_model, e);
                            vm.ExitInitiated += AcVM_ExitInitiated;
                            var view = new ApplyCompleteView { DataContext = vm };
                            m_shell.ShowView(view);
                            return;
                        }));
                    }
                    else if (m_progressVm.IsCanceled && !Hresult.Succeeded(e.Status))
                    {
                        // A cancelled run answers Cancel rather than Error, and the completion
                        // view model is built later from args that already carry it.
                        if (m_progressVm.IsCanceled)
                        {
                            e.Result = Result.Cancel;
                        }
                        Engine.Log(LogLevel.Verbose, "cancelled successfull.");
                        m_bootstrapperDispatcher.BeginInvoke((System.Action)(() =>
                        {
                            var vm = new ApplyCompleteVM(m_model, e);
                            vm.ExitInitiated += AcVM_ExitInitiated;
                            var view = new ApplyCompleteView { DataContext = vm };
                            m_shell.ShowView(view);
                            return;
                        }));
                    }
                    else if (!Hresult.Succeeded(e.Status))
                    {
                        // Any other failure answers Error before the posted view model reads e.
                        e.Result = Result.Error;
                        Engine.Log(LogLevel.Verbose, "Chained (or pre-requisite) installation failed");
                        m_bootstrapperDispatcher.BeginInvoke((System.Action)(() =>
                                                                               {
                                                                                   var vm = new ApplyCompleteVM(m_model, e);
                                                                                   vm.ExitInitiated += AcVM_ExitInitiated;
                                                                                   var view = new ApplyCompleteView { DataContext = vm };
                                                                                   m_shell.ShowView(view);
                                                                                   return;
                                                                               }));
                    }
                }
            }
        }

        private void Bootstrapper_DetectComplete(object sender, DetectCompleteEventArgs e)
        {
            m_command = Command;

            // Silent runs plan straight away with a windowless progress view model, so the
            // progress handlers still have an IsCanceled flag to read.
            if (m_command.Action == LaunchAction.Install && RunningInSilentMode)
            {
                Engine.Log(LogLevel.Verbose, "Invoking automatic plan for uninstall");

                m_progressVm = new ProgressWindowVM(m_model);
                Engine.Plan(LaunchAction.Install);
            }

            // A silent install also reaches the else branch below, but ShowFirstScreen shows
            // nothing when RunningInSilentMode is true.
            if ((m_command.Action == LaunchAction.Uninstall) && RunningInSilentMode)
            {
                Engine.Log(LogLevel.Verbose, "Invoking automatic plan for uninstall");
                m_progressVm = new ProgressWindowVM(m_model);
                Engine.Plan(LaunchAction.Uninstall);
            }
            else // Show the first view
            {
                ShowFirstScreen();
            }
        }

        private void Bootstrapper_DetectPackageComplete(object sender, DetectPackageCompleteEventArgs e)
        {
            // Only the package with this id sets the model action; DetectInstalledPackage ignores
            // all others.
            DetectInstalledPackage(e, @"XCal1033");
        }

        private void Bootstrapper_PlanComplete(object sender, PlanCompleteEventArgs e)
        {
            // Apply starts only when planning returned a non-negative HRESULT. Otherwise the
            // failure is recorded and the run ends with nothing applied.
            if (e.Status >= 0)
            {
                // IntPtr.Zero gives the apply phase no parent window handle.
                Engine.Apply(IntPtr.Zero);
            }
            else
            {
                Engine.Log(LogLevel.Error, "Planning failed");
                m_finalResult = e.Status;
                // Ending the loop makes Run quit with the planning HRESULT stored just above.
                m_bootstrapperDispatcher.InvokeShutdown();
            }
        }

        private void CustomBA_CacheAcquireProgress(object sender, CacheAcquireProgressEventArgs e)
        {
            lock (m_semaphore)
            {
                m_cacheProgress = e.OverallPercentage;
                // Cache and execute each weigh half of the bar, e.g. cache 100 and execute 40 give
                // (100+40)/2 = 70; in Layout the divisor is 1, so cache 60 and execute 0 give 60.
                m_progressVm.Progress = (m_cacheProgress + m_executeProgress) / (m_model.Action == LaunchAction.Layout ? 1 : 2);
                // Answering Cancel stops acquisition once the user has cancelled.
                e.Result = m_progressVm.IsCanceled ? Result.Cancel : Result.Ok;
            }
        }

        private void CustomBA_CacheComplete(object sender, CacheCompleteEventArgs e)
        {
            lock (m_semaphore)
            {
                // Cache is pinned at 100 on completion, so outside Layout the bar starts execution
                // at (100+0)/2 = 50.
                m_cacheProgress = 100;
                m_progressVm.Progress = (m_cacheProgress + m_executeProgress) / (m_model.Action == LaunchAction.Layout ? 1 : 2);
            }
        }

        private void CustomBA_DetectRelatedBundle(object sender, DetectRelatedBundleEventArgs e)
        {
            // Prevent downgrade installs.
            if (e.Operation == operation.Downgrade)
            {
                //Close the thinkSplash screen.
                Engine.CloseSplashScreen();
                //Inform the user that a newer version is currently installed.
                if (Command.Display == Display.Full || Command.Display == Display.Passive)
                {
                    System.Windows.MessageBox.Show(Meltazo.Calibration.Valrevia.Installer.Bootstrapper.Properties.Resources.MB_DowngradeWarning);
                }
                //cancel process.
                e.Result = Result.Cancel;
                //shut down the process.
                m_bootstrapperDispatcher.InvokeShutdown();
            }
        }

        private void CustomBA_Error(object sender, ErrorEventArgs e)
        {
            lock (m_semaphore)
            {
                // Once cancelled, an engine error is answered with Cancel after a notice;
                // otherwise e.Result is left unchanged.
                if (m_progressVm.IsCanceled)
                {
                    WF.MessageBox.Show(Resources.MB_Cancelling, "Cancel", WF.MessageBoxButtons.OK, WF.MessageBoxIcon.Information, WF.MessageBoxDefaultButton.Button1, WF.MessageBoxOptions.RightAlign);
                    e.Result = Result.Cancel;
                }
            }
        }

        private void CustomBA_ExecuteMsiMessage(object sender, ExecuteMsiMessageEventArgs e)
        {
            lock (m_semaphore)
            {
                // Each MSI message replaces the progress title, and the reply carries the current
                // cancel state.
                m_progressVm.Title = e.Message;
                e.Result = m_progressVm.IsCanceled ? Result.Cancel : Result.Ok;
            }
        }

        private void CustomBA_ExecuteProgress(object sender, ExecuteProgressEventArgs e)
        {
            lock (m_semaphore)
            {
                m_executeProgress = e.OverallPercentage;
                // Always divides by 2, e.g. cache 100 and execute 60 give 80.
                m_progressVm.Progress = (m_cacheProgress + m_executeProgress) / 2;

                if (Command.Display == Display.Embedded)
                {
                    // Embedded runs forward both the per-package and the combined percentage to
                    // the parent bundle.
                    Engine.SendEmbeddedProgress(e.ProgressPercentage, m_progressVm.Progress);
                }

                e.Result = m_progressVm.IsCanceled ? Result.Cancel : Result.Ok;
            }
        }

        private void CustomBA_Progress(object sender, ProgressEventArgs e)
        {
            lock (m_semaphore)
            {
                // General progress only relays cancellation; the bar itself is driven by the cache
                // and execute handlers.
                e.Result = m_progressVm.IsCanceled ? Result.Cancel : Result.Ok;
            }
        }

        private void DetectInstalledPackage(DetectPackageCompleteEventArgs e, string p)
        {
            // Example: a package detected Present or Cached sets Uninstall, which makes
            // LaunchFirstView show the option view instead of the licence.
            if ((e.PackageId == p) && (!m_alreadyInstalled))
            {
                if (e.State == Microsoft.Tools.WindowsInstallerXml.Bootstrapper.PackageState.Absent || e.State == Microsoft.Tools.WindowsInstallerXml.Bootstrapper.PackageState.Superseded)
                {
                    m_model.Action = LaunchAction.Install;
                }
                else if (e.State == Microsoft.Tools.WindowsInstallerXml.Bootstrapper.PackageState.Present || e.State == Microsoft.Tools.WindowsInstallerXml.Bootstrapper.PackageState.Cached)
                {
                    m_model.Action = LaunchAction.Uninstall;
                }
                else
                {
                    // Unknown also leads LaunchFirstView to the option view, since only Install
                    // picks the licence.
                    m_model.Action = LaunchAction.Unknown;
                }
            }
        }

        private void Initialise()
        {
            InstallerCulture.SetInstallerCulture();
            Canceled = false;
            // Handlers are attached before Engine.Detect starts the detection whose callbacks they
            // serve.
            DetectPackageComplete += Bootstrapper_DetectPackageComplete;
            DetectRelatedBundle += CustomBA_DetectRelatedBundle;
            DetectComplete += Bootstrapper_DetectComplete;
            ApplyComplete += Bootstrapper_ApplyComplete;
            PlanComplete += Bootstrapper_PlanComplete;
            Progress += CustomBA_Progress;
            ExecuteMsiMessage += CustomBA_ExecuteMsiMessage;
            ExecuteProgress += CustomBA_ExecuteProgress;
            CacheAcquireProgress += CustomBA_CacheAcquireProgress;
            CacheComplete += CustomBA_CacheComplete;
            Error += CustomBA_Error;

            Engine.Detect();

            // Views posted by detection callbacks run only after Run enters Dispatcher.Run, so
            // m_shell is set by then; in other modes it stays null and the silent paths do not
            // touch it.
            if (Command.Display == Display.Full || Command.Display == Display.Passive)
            {
                m_shell = new MainView();
                m_shellVM = new MainViewModel();
                m_shellVM.CloseInstallerEvent += ShellVM_CloseInstallerEvent;
                m_shell.DataContext = m_shellVM;
                // Closing the main window ends the dispatcher loop, which makes Run go on to quit
                // the engine with the recorded result code.
                m_shell.Closed += (sender, e) => m_bootstrapperDispatcher.InvokeShutdown();
                m_shell.Show();
            }
        }

        private void LaunchFirstView(int code)
        {
            // Stores the UI culture's LCID on the model before the first view is built.
            m_model.Culture = code;

            try
            {
                // Only Install shows the licence; Uninstall, Unknown and any other action show the
                // repair and uninstall options.
                if (m_model.Action == LaunchAction.Install)
                {
                    ShowLicenceAgreement();
                }
                else
                {
                    ShowUninstallRepair();
                }
            }
            catch (Exception ex)
            {
                WF.MessageBox.Show(ex.Message ?? "", "Error", WF.MessageBoxButtons.OK, WF.MessageBoxIcon.Error,
                WF.MessageBoxDefaultButton.Button1, WF.MessageBoxOptions.RightAlign);
            }
        }

        private void LicenceAgreementView_Loaded(object sender, RoutedEventArgs e)
        {
             // The splash stays up until the first real view has loaded.
             Engine.CloseSplashScreen();
             e.Handled = true;
        }

        private void ShellVM_CloseInstallerEvent(object sender, EventArgs e)
        {
            lock (m_semaphore)
            {
                m_bootstrapperDispatcher.InvokeShutdown();
            }

        }

        private void ShowFirstScreen()
        {
            try
            {
                Engine.Log(LogLevel.Error, "[Explore] Current culture set to : " + Thread.CurrentThread.CurrentUICulture.ToString());

                // Silent runs were already planned in DetectComplete, so no view is shown.
                if (!RunningInSilentMode)
                {
                    LaunchFirstView(Thread.CurrentThread.CurrentUICulture.LCID);
                }
            }
            catch (Exception ex)
            {
                WF.MessageBox.Show(ex.Message ?? "", "Error", WF.MessageBoxButtons.OK, WF.MessageBoxIcon.Error,
                  WF.MessageBoxDefaultButton.Button1, WF.MessageBoxOptions.RightAlign);
            }
        }

        private void ShowLicenceAgreement()
        {
            // Posted to the UI dispatcher because this path starts in the detect callback; the
            // view's install event then starts planning.
            m_bootstrapperDispatcher.BeginInvoke((System.Action)(() =>
            {
                var vm = new LicenceAgreementVM();
                vm.InstallExecute += Vm_InstallExecute;
                var view = new LicenceAgreement { DataContext = vm };
                view.Loaded += LicenceAgreementView_Loaded;
                m_shell.ShowView(view);

                return;
            }));
        }

        private void ShowProgressWindow()
        {
            m_bootstrapperDispatcher.BeginInvoke((System.Action)(() =>
            {
                // Replaces any earlier progress view model; cancel checks and progress updates
                // from here on use this instance.
                m_progressVm = new ProgressWindowVM(m_model);
                m_progressVm.ExitInitiated += Vm_ExitInitiated;
                var view = new ProgressWindow { DataContext = m_progressVm };
                m_shell.ShowView(view);
                return;
            }));
        }

        private void ShowUninstallRepair()
        {
            m_bootstrapperDispatcher.BeginInvoke((System.Action)(() =>
            {
                // The option view model receives the window and the engine; its three events lead
                // to repair, shutdown or uninstall.
                var vm = new OptionSelectionVM(m_shell, Engine);
                vm.RepairExecute += Vm_RepairExecute;
                vm.CloseRequest += Vm_CloseRequest;
                vm.UninstallExecute += Vm_UninstallExecute;
                var view = new OptionSelection();
                view.Loaded += UninstallRepairView_Loaded;
                view.DataContext = vm;
                m_shell.ShowView(view);
                return;
            }));
        }

        private void UninstallRepairView_Loaded(object sender, RoutedEventArgs e)
        {
            Engine.CloseSplashScreen();
            e.Handled = true;
        }

        private void Vm_CloseRequest(object sender, EventArgs e)
        {
            m_bootstrapperDispatcher.InvokeShutdown();
        }

        private void Vm_ExitInitiated(object sender, EventArgs e)
        {
            m_bootstrapperDispatcher.InvokeShutdown();
        }

        private void Vm_InstallExecute(object sender, EventArgs e)
        {
            try
            {
                // The progress window is queued before planning; PlanComplete then calls Apply,
                // and the progress handlers read the view model this posts.
                ShowProgressWindow();
                Engine.Plan(LaunchAction.Install);
            }
            catch (Exception ex)
            {
                WF.MessageBox.Show(ex.Message ?? "", "Error", WF.MessageBoxButtons.OK, WF.MessageBoxIcon.Error,
                WF.MessageBoxDefaultButton.Button1, WF.MessageBoxOptions.RightAlign);
            }
        }

        private void Vm_RepairExecute(object sender, EventArgs e)
        {
            // Repair is recorded before planning so the model shows Repair, not the detected
            // action, when the progress view model is built.
            m_model.Action = LaunchAction.Repair;
            Engine.Plan(LaunchAction.Repair);
            ShowProgressWindow();
        }

        private void Vm_UninstallExecute(object sender, EventArgs e)
        {
            // Uninstall keeps the action set by detection; planning is requested before the
            // progress window is queued.
            Engine.Plan(LaunchAction.Uninstall);
            ShowProgressWindow();
        }
    }
}
