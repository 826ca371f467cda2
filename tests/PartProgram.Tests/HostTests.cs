/*
 * Checks three paths outside the generator itself: the WCF service hosted in process over net.tcp,
 * the command-line harness talking to the service run under mono-service, and the SQL-backed input
 * repository when its server cannot be reached. The first test loads the shipped map through
 * GenerationTests.UseMaps, opens a RemotingHost endpoint and calls it through the generated
 * client, with one call that must come back as a typed fault. The second finds build outputs
 * relative to the test binaries. It runs the harness once with the service stopped, then again
 * after polling until port 8731 accepts connections, and finally signals the service to stop. Run
 * collects a child process's output, and Listening probes a local port.
 */
using System;
using System.Diagnostics;
using System.IO;
using System.Net.Sockets;
using System.ServiceModel;
using System.Threading;
using CartoTestRepository.Repositories.V1_2;
using Meltazo.Tamhini.Client.PartProgramService;
using Meltazo.Tamhini.Remoting;
using Xunit;

namespace PartProgram.Tests
{
    public class HostTests
    {
        [Fact]
        public void HostServesGenerationTranslationAndFaultsOverTcp()
        {
            GenerationTests.UseMaps(GenerationTests.ShippedMap);
            const string address = "net.tcp://127.0.0.1:8732/CartoGenerateService";
            using (var host = new RemotingHost())
            {
                // The client below is built with the same unsecured NetTcpBinding as this
                // endpoint, so both ends agree on the channel settings.
                host.AddServiceEndpoint(typeof(Meltazo.Tamhini.Remoting.v1.ICartoGenerateService), new NetTcpBinding(SecurityMode.None), address);
                host.Open();
                var client = new CartoGenerateServiceClient(new NetTcpBinding(SecurityMode.None), new EndpointAddress(address));
                try
                {
                    // Only the shipped map is loaded, so exactly one controller name is listed.
                    Assert.Equal(new[] { "Fanuc 30i" }, client.FetchAvailableControllerNames());
                    var input = new WcfPartProgramInput { AxisUnderTest = "X", NumberOfRuns = 1, Overrun = 1, PartProgramId = "9", TargetPositions = new[] { 0.0, 10.0 }, SignDetectionAxes = new string[0], PartProgramUnit = "millimetres" };
                    Assert.Contains("move_linear(X, 10)", client.GenerateIntermediateCode(input));
                    Assert.Contains("O9\r\n", client.GeneratePartProgram(input, "Fanuc 30i"));
                    // In this minimal program, start and stop give the % lines and machine_stop
                    // gives M00.
                    Assert.Equal("%\r\nM00\r\n%\r\n", client.TranslateIntermediateCode("#Intermediate language v1.0\nstart\nmachine_stop\nstop", "Fanuc 30i"));

                    // An unknown controller comes back as a FaultException whose detail carries a
                    // message.
                    var fault = Assert.Throws<FaultException<Meltazo.Tamhini.Client.PartProgramService.WcfCartoGenerateFault>>(
                        () => client.GeneratePartProgram(input, "Unknown"));
                    Assert.NotEmpty(fault.Detail.Message);
                }
                finally
                {
                    // Abort drops the channel without a closing exchange, so cleanup does not
                    // throw after a fault.
                    client.Abort();
                }
            }
        }

        [Fact]
        public void TestHarnessGeneratesThroughTheServiceRunningUnderMonoService()
        {
            // <root>/tests/PartProgram.Tests/bin/PartProgram.Tests/<configuration>/net48/
            var bin = new DirectoryInfo(AppDomain.CurrentDomain.BaseDirectory);
            // Six ".." steps lead from net48 up through <configuration>, PartProgram.Tests, bin,
            // PartProgram.Tests and tests to the root. From there the path is
            // <folder>/bin/<name>/<configuration>/net48, so output("stubs/System.ServiceProcess",
            // "System.ServiceProcess") gives
            // <root>/stubs/System.ServiceProcess/bin/System.ServiceProcess/<configuration>/net48.
            Func<string, string, string> output = (folder, name) => Path.Combine(bin.FullName, "../../../../../..", folder, "bin", name, bin.Parent.Name, "net48");
            string work = Path.Combine(Path.GetTempPath(), "partprog-harness");
            Directory.CreateDirectory(work);
            // Targets 0 and 50 with id 1234 are what the later checks for move_linear(X, 50) and
            // O1234 rely on.
            File.WriteAllText(Path.Combine(work, "input.json"), "{\"PartProgramId\":\"1234\",\"Feedrate\":500,\"AxisUnderTest\":\"X\",\"Dwell\":2,\"Overrun\":5,\"NumberOfRuns\":1,\"PartProgramUnit\":\"millimetres\",\"TargetPositions\":[0,50]}");
            // The arguments are the controller name, the input file and the output file. The
            // relative names resolve against the work folder.
            var harness = new ProcessStartInfo("mono", "\"" + Path.Combine(output("025_MeltazoCalibrationTamhiniTestHar/src", "TestHarness"), "TestHarness.exe") + "\" \"Fanuc 30i\" input.json out.nc")
            {
                UseShellExecute = false, WorkingDirectory = work, RedirectStandardOutput = true, RedirectStandardError = true
            };
            // MONO_PATH lets mono load the System.ServiceProcess stub built in this tree.
            harness.EnvironmentVariables["MONO_PATH"] = output("stubs/System.ServiceProcess", "System.ServiceProcess");

            // The client's service check stays in force: with the service stopped the job is refused.
            Assert.Contains("CARTO-Generate service is not running", Run(harness));

            // --no-daemon keeps the service in this process, so the Process handle can be
            // signalled and waited on.
            var service = Process.Start(new ProcessStartInfo("mono-service", "--no-daemon -d:\"" + output("004_MeltazoTamhiniRemoting/host", "PartProgramGenerationService") + "\" PartProgramGenerationService.exe") { UseShellExecute = false });
            try
            {
                // Polls for up to 100 × 200 ms = 20 s for the service port to open.
                for (int i = 0; i < 100 && !Listening(8731); i++)
                {
                    Thread.Sleep(200);
                }

                // The harness writes intermediate.txt next to out.nc in the work folder.
                Assert.Equal("Intermediate program has been generated.\nPart program has been generated.\n", Run(harness));
                Assert.Contains("move_linear(X, 50)", File.ReadAllText(Path.Combine(work, "intermediate.txt")));
                Assert.StartsWith("%\r\nO1234\r\n", File.ReadAllText(Path.Combine(work, "out.nc")));
            }
            finally
            {
                // mono-service stops the service and removes its lock file on SIGTERM.
                Process.Start("kill", service.Id.ToString()).WaitForExit();
                // Allows 20 s for a clean shutdown after SIGTERM before forcing it.
                if (!service.WaitForExit(20000))
                {
                    service.Kill();
                }
            }
        }

        private static string Run(ProcessStartInfo start)
        {
            using (var process = Process.Start(start))
            {
                // Both streams are read asynchronously before waiting, so a child that fills one
                // pipe cannot block the wait.
                var output = process.StandardOutput.ReadToEndAsync();
                var error = process.StandardError.ReadToEndAsync();
                if (!process.WaitForExit(60000))
                {
                    process.Kill();
                }

                // Standard output comes first, then standard error.
                return output.Result + error.Result;
            }
        }

        private static bool Listening(int port)
        {
            try
            {
                // The connection succeeds only if something is listening. A refused connection
                // raises SocketException.
                new TcpClient("127.0.0.1", port).Close();
                return true;
            }
            catch (SocketException)
            {
                return false;
            }
        }

        [Fact]
        public void RepositoryAnswersNullWhenTheDatabaseCannotBeReached()
        {
            // Port 1 with a 1 s timeout makes the connection fail quickly. Select answers null
            // instead of throwing.
            var repository = new PartProgramInputRepository("Data Source=127.0.0.1,1;Initial Catalog=Meltazo.Calibration.Carto;Connect Timeout=1");
            Assert.Null(repository.Select(Guid.NewGuid()));
        }
    }
}
