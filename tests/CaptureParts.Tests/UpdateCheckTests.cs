/*
 * Runs the software-update check against a local SOAP server that serves release data read from
 * releases.xml in the test output folder. Serve starts that server on a fixed port and returns it
 * for disposal, so each test that needs the server wraps its calls in a using block. The last test
 * starts no server and expects the failure to surface as CheckForUpdatesException.
 */
using System;
using System.IO;
using System.Threading.Tasks;
using Meltazo.Calibration.CheckForUpdatesService;
using UpdateServer;
using Xunit;

namespace CaptureParts.Tests
{
    // Job 5: the capture program's software-update check against the update-server stand-in
    // (App.config points the "ServiceSoap" endpoint at 127.0.0.1:18733).
    public class UpdateCheckTests
    {
        /// <summary>
        /// Product identifier sent with each query. The second test swaps it for a freshly
        /// generated GUID that no release entry can match.
        /// </summary>
        private const string Capture = "6897DDB9-59AC-4C1F-807D-D0FF2816890A";

        private static SoapServer Serve()
        {
            var server = new SoapServer(Releases.Load(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "releases.xml")));
            server.Start(18733);
            return server;
        }

        [Fact]
        public async Task OlderVersionGetsTheLatestRelease()
        {
            using (Serve())
            {
                var info = await new CheckForSoftwareUpdatesService().GetLatestSoftwareVersionInfo(Capture, "client", new Version(3, 0, 2, 7));
                Assert.True(info.UpdateIsAvailable);
                Assert.Equal("3.1.0.0", info.ProductVersion);
                Assert.Equal("http://127.0.0.1:8733/downloads/capture-3.1.0.0.msi", info.Url);
                Assert.Equal(2, info.Highlights.Count);
            }
        }

        [Fact]
        public async Task CurrentVersionOrUnknownProductGetsNoUpdate()
        {
            using (Serve())
            {
                var service = new CheckForSoftwareUpdatesService();
                // A client already at the latest release version gets no update offered.
                Assert.False((await service.GetLatestSoftwareVersionInfo(Capture, "client", new Version(3, 1, 0, 0))).UpdateIsAvailable);
                Assert.False((await service.GetLatestSoftwareVersionInfo(Guid.NewGuid().ToString(), "client", new Version(1, 0, 0, 0))).UpdateIsAvailable);
            }
        }

        [Fact]
        public Task NoServerIsReportedAsCheckForUpdatesException()
        {
            return Assert.ThrowsAsync<CheckForUpdatesException>(() => new CheckForSoftwareUpdatesService().GetLatestSoftwareVersionInfo(Capture, "client", new Version(1, 0, 0, 0)));
        }
    }
}
