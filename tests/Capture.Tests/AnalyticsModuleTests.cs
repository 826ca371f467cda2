/*
 * Loads the on-demand module from the program's embedded module catalogue out of the built
 * program's folder and initialises it into a rig container. It then checks that a cancelled run
 * leaves start and cancel entries in the trace. The trace listener is added only for the run and
 * removed in finally, so other tests' output is not captured.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Resources;
using System.Threading;
using System.Threading.Tasks;
using System.Xaml;
using Meltazo.Calibration.Jalvifen.Api;
using Meltazo.Calibration.Jalvifen.Models;
using Meltazo.Calibration.Jalvifen.Models.TestRunner;
using Microsoft.Practices.EnterpriseLibrary.ExceptionHandling;
using Microsoft.Practices.Prism.Modularity;
using Microsoft.Practices.Unity;
using Xunit;

namespace Capture.Tests
{
    // The on-demand analytics module of the program's module catalogue, looked for beside Capture.exe as
    // App.LoadOnDemand does, wraps the program's test runner factory and reports a run to the EQATEC stand-in's trace.
    [Collection("Settings.Default")]
    public class AnalyticsModuleTests
    {
        [Fact]
        public async Task ModuleBesideTheProgramTracksARun()
        {
            var bin = AppDomain.CurrentDomain.BaseDirectory.TrimEnd(Path.DirectorySeparatorChar);
            // Climbs from this test's output folder to the program's build output, reusing the
            // name of the configuration folder that holds this test's output folder.
            var programFolder = Path.Combine(bin, "..", "..", "..", "..", "..", "..", "011_MeltazoCalibrationJalvifen", "src", "bin", "Capture", Path.GetFileName(Path.GetDirectoryName(bin)), "net48");
            var catalogue = (ModuleCatalog)XamlServices.Load(new ResourceManager("Capture.g", typeof(XLLaserSystem).Assembly).GetStream("modulecatalog.xaml"));
            var rig = await new TestRunnerTests.Rig().Start("TimeBased");
            // The plain factory that the module wraps, registered as one instance per container.
            rig.Container.RegisterType<ITestRunnerFactory, XL80TestRunnerFactory>(new ContainerControlledLifetimeManager());
            rig.Container.RegisterInstance(new ExceptionManager(new List<ExceptionPolicyDefinition>()));

            var trace = new StringWriter();
            var listener = new TextWriterTraceListener(trace);
            Trace.Listeners.Add(listener);
            try
            {
                var module = catalogue.Modules.Single(m => m.InitializationMode == InitializationMode.OnDemand);
                // The catalogue's Ref is rebased onto the program folder before loading.
                module.Ref = Path.Combine(programFolder, module.Ref);
                Assert.True(File.Exists(module.Ref), module.Ref);
                new ModuleInitializer(new UnityServiceLocator(rig.Container)).Initialize(module);

                // Resolved after initialisation, so the module's registration is the one used.
                var runner = rig.Container.Resolve<ITestRunnerFactory>().Create("TimeBased");
                // An already-cancelled token ends the run at once with a cancellation, which
                // produces the start and cancel trace entries checked below.
                await Assert.ThrowsAnyAsync<OperationCanceledException>(() => runner.RunTest(rig.Document, new CancellationToken(true), new Progress<TestProgress>()));
            }
            finally
            {
                Trace.Listeners.Remove(listener);
            }

            Assert.Contains("Analytics FeatureStart: RunTest", trace.ToString());
            Assert.Contains("Analytics FeatureCancel: RunTest", trace.ToString());
        }
    }
}
