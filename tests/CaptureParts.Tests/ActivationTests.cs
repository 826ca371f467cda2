/*
 * Drives product activation against a local HTTP server and checks the failure reason that
 * activation reports. Activate turns the callback-based activation into an awaitable task, so each
 * test can await the result and error pair. One test first starts a server that refuses. The other
 * points at a port where this test starts no server.
 */
using System.Collections.Generic;
using System.Threading.Tasks;
using LicenceServer;
using MixedLib;
using Xunit;

namespace CaptureParts.Tests
{
    // The product activation as the capture program's registration drives it: the licence check
    // stays in force, and the licence-server stand-in refuses.
    public class ActivationTests
    {
        private static Task<(bool result, CMMixedException error)> Activate(string server)
        {
            var done = new TaskCompletionSource<(bool, CMMixedException)>();
            var manager = new CMLicenseInitMgr("XCal-Capture", "Meltazo plc");
            var activation = new CMAutomaticActivation(new Dictionary<string, string> { { "CUSTOMER_NAME", "Test" } });
            // The handler disposes the activation and the licence manager before completing the
            // task, so both stay alive until the callback fires. The task is completed only here,
            // so if the callback never fires, the awaited task never finishes.
            activation.OnActionCompleteResult += (result, error) =>
            {
                activation.Dispose();
                manager.Dispose();
                done.SetResult((result, error));
            };
            activation.AutomaticAction(new List<string> { "YOUR-ACTIVATION-KEY" }, server);
            return done.Task;
        }

        [Fact]
        public async Task LicenceServerRefusesActivation()
        {
            using (var server = new RefusingServer())
            {
                server.Start(18734);
                var (result, error) = await Activate("http://127.0.0.1:18734/");
                Assert.False(result);
                Assert.Equal(EMExceptionReason.eActionDeniedByServer, error.GetReason());
            }
        }

        [Fact]
        public async Task NoLicenceServerIsAConnectError()
        {
            var (result, error) = await Activate("127.0.0.1:18735");
            Assert.False(result);
            Assert.Equal(EMExceptionReason.eFlxActTranConnectToServerError, error.GetReason());
        }
    }
}
