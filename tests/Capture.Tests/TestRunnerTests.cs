/*
 * Runs capture tests against the XLLaserSystem built by Rig, which the live-status and analytics
 * tests also use. Rig.Start attaches a device path, registers the device services and the laser
 * system in a Unity container, waits for a connection and creates a one-run, three-target
 * document. Stream then feeds packets carrying the shared Position until it is cancelled. The
 * tests cover a time-triggered run, the single laser-system instance, failure on unplugging, dwell
 * counting and XM60 trigger cancellation.
 */
using System;
using System.Linq;
using System.Threading;
using System.Threading.Tasks;
using LaserInstruments;
using Meltazo.Calibration;
using Meltazo.Calibration.Devices.XC;
using Meltazo.Calibration.Devices.XL;
using Meltazo.Calibration.Jalvifen.Api;
using Meltazo.Calibration.Jalvifen.Models;
using Meltazo.Calibration.Jalvifen.Models.TestRunner;
using Meltazo.Calibration.Jalvifen.Models.XL;
using Meltazo.Calibration.Jalvifen.Models.XM60;
using Meltazo.Calibration.Jalvifen.Services;
using Microsoft.Practices.Prism.PubSubEvents;
using Microsoft.Practices.Unity;
using Xunit;

namespace Capture.Tests
{
    // Job 2: a test run by the XL80 test runner through the laser system, on the XL80 stand-in instrument.
    [Collection("Settings.Default")]
    public class TestRunnerTests
    {
        private const int StreamIn = 0x82;

        /// <summary>
        /// Start must be awaited before the other members are used, since it sets System and
        /// Document.
        /// </summary>
        internal sealed class Rig
        {
            public readonly UsbTmcInstrument Laser = new UsbTmcInstrument(0x14);
            public readonly DevicePaths Paths = new DevicePaths();
            public readonly IUnityContainer Container = new UnityContainer();
            public XLLaserSystem System;
            public TestDocument Document;

            public async Task<Rig> Start(string triggerMode)
            {
                Laser.Strings[4] = "2020-01-02";  // calibration date
                Paths.Attach(XL80DevicePathEnumerator.DriverInterfaceGuid, "xl80");
                var events = new EventAggregator();
                Container.RegisterInstance<IDeviceService<IXLDevice>>(new XLDeviceService(new XL80Connector(new RealDelay(), Paths, Laser), new XL80DevicePathEnumerator(Paths)));
                Container.RegisterInstance<IDeviceService<IXCDevice>>(new WeatherStationService(new XC80Connector(new RealTimer(), Paths, new UsbTmcInstrument((ushort)XCProductId.XC80)), new XCDevicePathEnumerator(Paths)));
                Container.RegisterInstance<ITimer>(new RealTimer());
                Container.RegisterInstance<IEventAggregator>(events);
                Container.RegisterInstance<IXL80TriggerFactory>(new XL80TriggerFactory(events));
                // The laser system as XL80ContainerRegistration maps it (its RegisterTypes names WPF types, which Mono can't load).
                Container.RegisterType<ILaserSystem, XLLaserSystem>(new ContainerControlledLifetimeManager());
                Container.RegisterType<IXLLaserSystem, XLLaserSystem>(new ContainerControlledLifetimeManager());
                System = (XLLaserSystem)Container.Resolve<IXLLaserSystem>();
                // Waits up to about five seconds for a connection and does not throw on timeout.
                // The time-triggered test asserts the status afterwards.
                for (int i = 0; i < 500 && System.ConnectionStatus != ConnectionStatus.Connected; i++) await Task.Delay(10);

                var service = new TestDocumentService(new SoftwareInformationService(), events);
                service.TestMethod.NumberOfRuns = 1;
                service.TestMethod.TriggerSettings.TriggerMode = triggerMode;
                service.TestMethod.TriggerSettings.TriggerPeriod = 0.1;
                // Targets 0, 0.001 and 0.002 for one run.
                service.ModifyTargets(0, 0.002, 0.001, 3);
                service.CreateTestDocument();
                Document = service.Current;
                return this;
            }

            /// <summary>
            /// The streaming loop reads this for each batch, so a test moves the laser by setting
            /// it while streaming runs.
            /// </summary>
            public long Position;

            public void Stream(CancellationToken token)
            {
                // Runs unawaited until the token is cancelled, and callers cancel it when they are
                // done.
                Task.Run(async () =>
                {
                    while (!token.IsCancellationRequested)
                    {
                        // Every 20 ms, a batch of 250 identical packets at the current Position.
                        Laser.Stream(StreamIn, Enumerable.Range(0, 250).SelectMany(i => new XL80Packet { FullPosition = Position, SignalStrength = 255, LaserStatus = (XLLaserStatus)0x1C00 }.GetBytes()).ToArray());
                        await Task.Delay(20);
                    }
                });
            }
        }

        [Fact]
        public async Task TimeTriggeredRunCapturesAnErrorAtEveryTarget()
        {
            var rig = await new Rig().Start("TimeBased");
            Assert.Equal(ConnectionStatus.Connected, rig.System.ConnectionStatus);
            using (var streaming = new CancellationTokenSource())
            using (var timeout = new CancellationTokenSource(TimeSpan.FromSeconds(30)))
            {
                // Streaming starts before the run so that readings reach the triggers.
                rig.Stream(streaming.Token);
                var runner = new XL80TestRunnerFactory(rig.System).Create("TimeBased");
                await runner.RunTest(rig.Document, timeout.Token, new Progress<TestProgress>());
                streaming.Cancel();
            }

            // One error per target, in sequence order, with none missed.
            Assert.Equal(rig.Document.TestMethod.TargetSequence, rig.Document.Errors.Select(e => e.Target));
            Assert.All(rig.Document.Errors, e => Assert.False(e.IsMissed));
        }

        [Fact]
        public async Task BothLaserInterfacesGetTheOneLaserSystem()
        {
            var rig = await new Rig().Start("TimeBased");
            Assert.Same(rig.System, rig.Container.Resolve<ILaserSystem>());
        }

        [Fact]
        public async Task UnpluggingTheLaserDuringARunFailsTheTest()
        {
            var rig = await new Rig().Start("TimeBased");
            using (var timeout = new CancellationTokenSource(TimeSpan.FromSeconds(30)))
            {
                var runner = new XL80TestRunnerFactory(rig.System).Create("TimeBased");
                // The run starts without streaming and is not awaited until after the unplug, 200
                // ms later.
                var run = runner.RunTest(rig.Document, timeout.Token, new Progress<TestProgress>());
                await Task.Delay(200);
                rig.Laser.Unplug();
                rig.Paths.Detach(XL80DevicePathEnumerator.DriverInterfaceGuid, "xl80");
                // Losing the device ends the run with exactly this failure type.
                await Assert.ThrowsAsync<TestFailedException>(() => run);
            }
        }

        [Fact]
        public void DwellOfFiftyReadingsTriggersOnTheFiftiethFrameInTheBand()
        {
            // 0.05 s at 1000 Hz is 50 readings, under the cap of 100, so every in-band frame counts.
            var trigger = new Trigger(10.0, 1000.0, new TriggerSettings { TriggerWidth = 1.0, TriggerStability = 1.0, TriggerDwell = 0.05 }, null);
            var frame = new LaserFrame { LatestReading = 10.0 };
            // Forty-nine in-band frames do not trigger; the fiftieth completes the dwell.
            for (int i = 1; i < 50; i++)
                Assert.False(trigger.IsTriggerDetected(frame));
            Assert.True(trigger.IsTriggerDetected(frame));
        }

        /// <summary>
        /// Fires on the first reading and records it, so a pending trigger completes with whatever
        /// Process passes next.
        /// </summary>
        private sealed class FirstReadingTrigger : IXM60Trigger
        {
            public XM60Reading TriggeredValue { get; private set; }
            public bool IsTriggerDetected(XM60Reading value) { TriggeredValue = value; return true; }
            public bool IsTargetMissed(XM60Reading value) { return false; }
        }

        [Fact]
        public async Task CancellingAnEndedXM60TriggerLeavesTheNextOnePending()
        {
            var detector = new XM60TriggerDetector();
            using (var first = new CancellationTokenSource())
            using (var second = new CancellationTokenSource())
            {
                var ended = detector.TriggerAsync(new FirstReadingTrigger(), first.Token);
                detector.Process(new XM60Reading());
                await ended;
                // The second trigger gets its own token and is set up before the first token is
                // cancelled.
                var next = detector.TriggerAsync(new FirstReadingTrigger(), second.Token);
                first.Cancel();
                // Cancelling the finished trigger's token must not reach the pending trigger.
                Assert.False(next.IsCanceled);
                var reading = new XM60Reading();
                detector.Process(reading);
                // It completes with the same reading that was processed after the cancel.
                Assert.Same(reading, await next);
            }
        }
    }
}
