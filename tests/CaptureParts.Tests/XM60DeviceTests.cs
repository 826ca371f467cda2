/*
 * Checks that an XM-60 device turns a failed launch-stream read into its FatalErrorOccurred event,
 * carrying the device path. The controller is a RealProxy transparent proxy that answers calls by
 * method name, and self-tuning does nothing. The test initializes the device, waits up to three
 * seconds for the event, then disposes the device.
 */
using System;
using System.IO;
using System.Runtime.Remoting.Messaging;
using System.Runtime.Remoting.Proxies;
using System.Threading;
using System.Threading.Tasks;
using LaserInstruments;
using Meltazo.Calibration.Devices.XM;
using Meltazo.Calibration.Devices.XM.RollTuning;
using Meltazo.Calibration.Jalvifen.Models.XM60;
using Xunit;

namespace CaptureParts.Tests
{
    public class XM60DeviceTests
    {
        // An XM-60 controller whose launch stream read fails; the receiver stream stays quiet.
        private class FailingLaunchProxy : RealProxy
        {
            public FailingLaunchProxy() : base(typeof(IXM60Proxy)) { }

            public override IMessage Invoke(IMessage msg)
            {
                var call = (IMethodCallMessage)msg;
                object result = null;
                // Any method not listed returns null. The receiver read returns a task that never
                // completes, so only the launch read can produce the failure.
                switch (call.MethodName)
                {
                    // Property getters reach Invoke as get_ methods, so the Path property is
                    // answered under get_Path.
                    case "get_Path": result = "xm60"; break;
                    case "ReadDeviceConfiguration": result = new XM60Configuration(); break;
                    case "ReadWavelengths": result = new[] { 0.000633, 0.000633, 0.000633 }; break;
                    case "StartLaunchStreamAsync":
                    case "StartReceiverStreamAsync": result = Task.FromResult(true); break;
                    case "ReadReceiverStreamAsync": result = new TaskCompletionSource<int>().Task; break;
                    case "ReadLaunchStreamAsync": result = Task.FromException<int>(new IOException("launch pipe failed")); break;
                }
                // The ReturnMessage has no out arguments and carries the chosen value back to
                // whoever called through the transparent proxy.
                return new ReturnMessage(result, null, 0, call.LogicalCallContext, call);
            }
        }

        private class NoTuning : IPerformSelfTuning
        {
            public RollCalibrator RollCalibrator { get; } = new RollCalibrator();
            public Task PerformTuningAsync(IXM60RollProxy device, CancellationToken token) { return Task.FromResult(0); }
            public void RestoreDefaultRollTuningParameters(IXM60RollProxy device) { }
        }

        [Fact]
        public async Task AFailedLaunchStreamReadRaisesAFatalError()
        {
            var proxy = (IXM60Proxy)new FailingLaunchProxy().GetTransparentProxy();
            var device = new XM60Device(proxy, new XM60DevicePathEnumerator(new DevicePaths()), new NoTuning());
            var fatal = new TaskCompletionSource<string>();
            device.FatalErrorOccurred += (s, e) => fatal.TrySetResult(e.Path);
            device.Initialize();
            // WhenAny finishes with whichever task completes first. Comparing it with Assert.Same
            // means a missing event fails the test after three seconds instead of hanging it.
            Assert.Same(fatal.Task, await Task.WhenAny(fatal.Task, Task.Delay(3000)));
            Assert.Equal("xm60", fatal.Task.Result);
            device.Dispose();
        }
    }
}
