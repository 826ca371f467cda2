// Example host: plays the WiX Burn engine's part, which does not exist here. It creates the
// bootstrapper application as Burn's managed host does (a new AppDomain configured by the BA's
// BootstrapperCore.config, BootstrapperApplicationFactory.Create, OnStartup) and answers the BA's
// Detect/Plan/Apply/Quit calls by raising the engine's callbacks from its own thread. It installs
// nothing: packages are only a state that apply moves to present or absent.
//   BurnHost <BA folder> [/quiet|/passive] [/uninstall|/repair] [/present] [/fail] [BA arguments]
using System;
using System.Collections.Concurrent;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Text;
using System.Threading;
using Microsoft.Tools.WindowsInstallerXml.Bootstrapper;

namespace BurnHost
{
    /// <summary>
    /// Plays Burn's engine. The BA's Detect, Plan and Apply calls only queue work items, and
    /// RunEngineLoop runs them in order on the thread that called it, raising the BA's callbacks
    /// there. Quit stores the exit code and completes the queue, which ends the loop.
    /// MarshalByRefObject lets the BA, in its own AppDomain, call this object through a proxy.
    /// </summary>
    public class ExampleEngine : MarshalByRefObject, IBootstrapperEngine
    {
        // ERROR_INSTALL_USEREXIT as an HRESULT, the status of a cancelled apply.
        public const int UserExit = unchecked((int)0x80070642);

        /// <summary>
        /// Holds the work items queued by Detect, Plan and Apply. BlockingCollection lets the BA's
        /// thread add items while the engine thread consumes them. CompleteAdding in Quit ends
        /// GetConsumingEnumerable once the queue is empty.
        /// </summary>
        private readonly BlockingCollection<Action> m_queue = new BlockingCollection<Action>();
        /// <summary>
        /// Plan sets this as soon as it is called, not when its work runs. Apply's work item reads
        /// it at the time that item runs.
        /// </summary>
        private LaunchAction m_planned;

        /// <summary>
        /// packageId is the only package ever reported, and state is its starting detect state.
        /// applyStatus is what Apply reports when nothing was cancelled; a negative value leaves
        /// State unchanged.
        /// </summary>
        public ExampleEngine(string packageId, PackageState state, int applyStatus)
        {
            PackageId = packageId;
            State = state;
            ApplyStatus = applyStatus;
        }

        public IBootstrapperApplication Application { get; set; }
        public string PackageId { get; private set; }
        public PackageState State { get; private set; }
        public int ApplyStatus { get; private set; }
        public int? ExitCode { get; private set; }
        public StringBuilder Log { get; } = new StringBuilder();

        /// <summary>
        /// Returning null gives the remoting proxy an unlimited lease, so the BA's domain can keep
        /// calling this object for the whole run.
        /// </summary>
        public override object InitializeLifetimeService() { return null; }

        /// <summary>Runs the engine thread's work until the BA calls Quit.</summary>
        public int RunEngineLoop()
        {
            // The loop blocks on an empty queue until the next call or Quit, and runs items one at
            // a time in the order they were added.
            foreach (Action work in m_queue.GetConsumingEnumerable())
                work();
            return ExitCode ?? -1;
        }

        public void Detect(IntPtr hwndParent)
        {
            m_queue.Add(() =>
            {
                // Reports one package with the detect state given at construction, and 0 as the
                // status of both complete callbacks.
                Application.OnDetectBegin(false, 1);
                Application.OnDetectPackageBegin(PackageId);
                Application.OnDetectPackageComplete(PackageId, 0, State);
                Application.OnDetectComplete(0);
            });
        }

        public void Plan(LaunchAction action)
        {
            m_planned = action;
            m_queue.Add(() =>
            {
                Application.OnPlanBegin(1);
                // Uninstall requests Absent and any other action requests Present. The BA may
                // change the request through the ref parameter, and OnPlanPackageComplete reports
                // the changed value.
                RequestState request = action == LaunchAction.Uninstall ? RequestState.Absent : RequestState.Present;
                Application.OnPlanPackageBegin(PackageId, ref request);
                Application.OnPlanPackageComplete(PackageId, 0, State, request, ActionState.None, ActionState.None);
                Application.OnPlanComplete(0);
            });
        }

        public void Apply(IntPtr hwndParent)
        {
            m_queue.Add(() =>
            {
                // If OnApplyBegin returns Cancel, caching and execute are skipped and UserExit
                // goes straight to OnApplyComplete.
                int status = Application.OnApplyBegin() == Result.Cancel ? UserExit : 0;
                // Caching runs for install and repair but not for uninstall, and reports one
                // progress step at 50 of 100.
                if (status == 0 && m_planned != LaunchAction.Uninstall)
                {
                    Application.OnCacheBegin();
                    if (Application.OnCacheAcquireProgress(PackageId, null, 50, 100, 50) == Result.Cancel)
                        status = UserExit;
                    Application.OnCacheComplete(status);
                }
                // There are two execute steps, at 50 and 100 percent. A Cancel from either
                // callback sets UserExit, and the loop condition stops after that step. Because ||
                // short-circuits, a Cancel from OnExecuteProgress means OnProgress is not called.
                for (int percent = 50; status == 0 && percent <= 100; percent += 50)
                {
                    if (Application.OnExecuteProgress(PackageId, percent, percent) == Result.Cancel
                        || Application.OnProgress(percent, percent) == Result.Cancel)
                        status = UserExit;
                }
                if (status == 0)
                {
                    // If nothing was cancelled, the status given at construction is reported. A
                    // non-negative status moves State to Absent after an uninstall and to Present
                    // otherwise. A negative one leaves State as detected.
                    status = ApplyStatus;
                    if (status >= 0)
                        State = m_planned == LaunchAction.Uninstall ? PackageState.Absent : PackageState.Present;
                }
                Application.OnApplyComplete(status, ApplyRestart.None);
            });
        }

        /// <summary>
        /// Quit lets the loop run the items already queued, then end and return this code.
        /// </summary>
        public void Quit(int dwExitCode)
        {
            ExitCode = dwExitCode;
            m_queue.CompleteAdding();
        }

        /// <summary>
        /// The lock keeps log lines from the BA's thread and the engine thread from interleaving
        /// inside the StringBuilder.
        /// </summary>
        void IBootstrapperEngine.Log(LogLevel level, string message) { lock (Log) Log.AppendLine(level + ": " + message); }
        public void CloseSplashScreen() { }
        /// <summary>
        /// Reports exactly one package, matching the single PackageId the callbacks use.
        /// </summary>
        public void GetPackageCount(out int pcPackages) { pcPackages = 1; }
        /// <summary>
        /// Every variable lookup returns the same failing HRESULT and no value.
        /// </summary>
        public int GetVariableNumeric(string wzVariable, out long pllValue) { pllValue = 0; return unchecked((int)0x80070490); }
        public int GetVariableString(string wzVariable, IntPtr wzValue, ref int pcchValue) { return unchecked((int)0x80070490); }
        public int GetVariableVersion(string wzVariable, out long pqwValue) { pqwValue = 0; return unchecked((int)0x80070490); }
        /// <summary>
        /// Formatting and escaping both return the input unchanged through CopyOut.
        /// </summary>
        public int FormatString(string wzIn, StringBuilder wzOut, ref int pcchOut) { return CopyOut(wzIn, wzOut, ref pcchOut); }
        public int EscapeString(string wzIn, StringBuilder wzOut, ref int pcchOut) { return CopyOut(wzIn, wzOut, ref pcchOut); }
        /// <summary>
        /// Every condition evaluates to false.
        /// </summary>
        public void EvaluateCondition(string wzCondition, out bool pf) { pf = false; }
        public void SendEmbeddedError(int dwErrorCode, string wzMessage, int dwUIHint, out int pnResult) { pnResult = 0; }
        public void SendEmbeddedProgress(int dwProgressPercentage, int dwOverallProgressPercentage, out int pnResult) { pnResult = 0; }
        public void SetUpdate(string wzLocalSource, string wzDownloadSource, long qwValue, UpdateHashType hashType, byte[] rgbHash, int cbHash) { }
        public void SetLocalSource(string wzPackageOrContainerId, string wzPayloadId, string wzPath) { }
        public void SetDownloadSource(string wzPackageOrContainerId, string wzPayloadId, string wzUrl, string wzUser, string wzPassword) { }
        public void SetVariableNumeric(string wzVariable, long llValue) { }
        public void SetVariableString(string wzVariable, IntPtr wzValue) { }
        public void SetVariableVersion(string wzVariable, long qwValue) { }
        /// <summary>
        /// Elevation reports success without doing anything.
        /// </summary>
        public int Elevate(IntPtr hwndParent) { return 0; }
        public void LaunchApprovedExe(IntPtr hwndParent, string wzApprovedExeForElevationId, string wzArguments, int dwWaitForInputIdleTimeout) { }

        private static int CopyOut(string value, StringBuilder output, ref int length)
        {
            output.Clear().Append(value);
            // The length is set to the string's length in characters, and 0 is returned whatever
            // size the caller passed in.
            length = value.Length;
            return 0;
        }

        /// <summary>The command line as Burn hands it to the BA.</summary>
        public static Command MakeCommand(LaunchAction action, Display display, string commandLine)
        {
            // The fields are non-public, so reflection sets them. Since Command is a struct,
            // holding it as an object means SetValue changes this one boxed copy, which the final
            // cast then unboxes.
            object command = new Command();
            SetField(command, "action", action);
            SetField(command, "display", display);
            SetField(command, "wzCommandLine", commandLine);
            return (Command)command;
        }

        private static void SetField(object target, string name, object value)
        {
            // The names must match Command's non-public field names. A missing one yields a null
            // FieldInfo, and the call throws NullReferenceException.
            typeof(Command).GetField(name, BindingFlags.Instance | BindingFlags.NonPublic).SetValue(target, value);
        }
    }

    public static class Program
    {
        public static int Main(string[] args)
        {
            // args[0] is the BA folder and is required. The remaining arguments are options,
            // tested by exact match.
            string folder = Path.GetFullPath(args[0]);
            string[] options = args.Skip(1).ToArray();
            // When both are given, /quiet wins over /passive and /uninstall wins over /repair.
            Display display = options.Contains("/quiet") ? Display.None : options.Contains("/passive") ? Display.Passive : Display.Full;
            LaunchAction action = options.Contains("/uninstall") ? LaunchAction.Uninstall : options.Contains("/repair") ? LaunchAction.Repair : LaunchAction.Install;
            // The package id depends on whether the folder path contains CustomMBA or the folder
            // holds CustomMBA.dll.
            string packageId = folder.Contains("CustomMBA") || File.Exists(Path.Combine(folder, "CustomMBA.dll")) ? "XCalDC1033" : "XCal1033";
            // /present starts the package as installed. /fail makes apply report the given failing
            // HRESULT instead of 0.
            var engine = new ExampleEngine(packageId, options.Contains("/present") ? PackageState.Present : PackageState.Absent,
                options.Contains("/fail") ? unchecked((int)0x80070643) : 0);

            // Burn's managed host: an AppDomain rooted at the BA's folder and configured by its
            // BootstrapperCore.config, in which the factory creates the BA named there.
            var setup = new AppDomainSetup { ApplicationBase = folder, ConfigurationFile = Path.Combine(folder, "BootstrapperCore.config") };
            // The BA and its config load in a separate AppDomain, so the factory is created there
            // and reached through a proxy.
            AppDomain domain = AppDomain.CreateDomain("BootstrapperApplication", null, setup);
            var factory = (BootstrapperApplicationFactory)domain.CreateInstanceAndUnwrap(
                typeof(BootstrapperApplicationFactory).Assembly.FullName, typeof(BootstrapperApplicationFactory).FullName);
            // Options meant only for this host are removed before the rest are joined into the
            // BA's command line: anything starting with /quiet, /present and /fail. /passive,
            // /uninstall, /repair and BA arguments pass through.
            Command command = ExampleEngine.MakeCommand(action, display, string.Join(" ", options.Where(o => !o.StartsWith("/quiet") && o != "/present" && o != "/fail")));
            // Create is given this engine, which the BA reaches across the domain boundary because
            // ExampleEngine derives from MarshalByRefObject.
            engine.Application = factory.Create(engine, ref command);
            // OnStartup runs on this thread, and the engine loop then runs on it too. So work that
            // the BA queues during OnStartup runs only after OnStartup returns.
            engine.Application.OnStartup();
            // Blocks until the BA calls Quit.
            int exitCode = engine.RunEngineLoop();
            Console.Write(engine.Log);
            // Reports the final package state, which apply changes only when its status is
            // non-negative.
            Console.WriteLine("Exit code " + exitCode + ", package " + engine.PackageId + " " + engine.State);
            return exitCode;
        }
    }
}
