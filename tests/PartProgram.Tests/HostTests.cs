using System;
using System.ServiceModel;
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
                host.AddServiceEndpoint(typeof(Meltazo.Tamhini.Remoting.v1.ICartoGenerateService), new NetTcpBinding(SecurityMode.None), address);
                host.Open();
                var client = new CartoGenerateServiceClient(new NetTcpBinding(SecurityMode.None), new EndpointAddress(address));
                try
                {
                    Assert.Equal(new[] { "Fanuc 30i" }, client.FetchAvailableControllerNames());
                    var input = new WcfPartProgramInput { AxisUnderTest = "X", NumberOfRuns = 1, Overrun = 1, PartProgramId = "9", TargetPositions = new[] { 0.0, 10.0 }, SignDetectionAxes = new string[0], PartProgramUnit = "millimetres" };
                    Assert.Contains("move_linear(X, 10)", client.GenerateIntermediateCode(input));
                    Assert.Contains("O9\r\n", client.GeneratePartProgram(input, "Fanuc 30i"));
                    Assert.Equal("%\r\nM00\r\n%\r\n", client.TranslateIntermediateCode("#Intermediate language v1.0\nstart\nmachine_stop\nstop", "Fanuc 30i"));

                    var fault = Assert.Throws<FaultException<Meltazo.Tamhini.Client.PartProgramService.WcfCartoGenerateFault>>(
                        () => client.GeneratePartProgram(input, "Unknown"));
                    Assert.NotEmpty(fault.Detail.Message);
                }
                finally
                {
                    client.Abort();
                }
            }
        }

        [Fact]
        public void RepositoryAnswersNullWhenTheDatabaseCannotBeReached()
        {
            var repository = new PartProgramInputRepository("Data Source=127.0.0.1,1;Initial Catalog=Meltazo.Calibration.Carto;Connect Timeout=1");
            Assert.Null(repository.Select(Guid.NewGuid()));
        }
    }
}
