using System;
using System.IO;
using System.Linq;
using Meltazo.Calibration.Valrevia.Api;
using Meltazo.Calibration.Valrevia.Model.Interface;
using Meltazo.Calibration.Valrevia.Persistence;
using Meltazo.Calibration.Valrevia.Persistence.Repositories.Mongo_1_0;
using Meltazo.Calibration.Valrevia.Infrastructure.Library.Services;
using Meltazo.Calibration.UnitService.Interface;
using Meltazo.Calibration.Valrevia.Infrastructure.DataAccess;
using Microsoft.Practices.Unity;
using Xunit;

namespace AnalysisApp.Tests
{
    /// <summary>Job 1: the API mode browses and runs the analysis modules found beside the program.</summary>
    public class ApiTests : IDisposable
    {
        private readonly string m_dir = Path.Combine(Path.GetTempPath(), "AnalysisApp.Tests", Guid.NewGuid().ToString("N"));
        private readonly AnalysisService m_api;

        public ApiTests()
        {
            Directory.CreateDirectory(m_dir);
            m_api = ApiHost.Create(m_dir);
        }

        public void Dispose()
        {
            Directory.Delete(m_dir, true);
        }

        private ITestDocument Sample()
        {
            return ApiHost.Sample(m_dir).TestDoc;
        }

        [Fact]
        public void BrowsesAndAnalysesWithTheModulesBesideIt()
        {
            Assert.Contains(AnalysisService.Iso230Part2, m_api.BrowseAnalyses("ATA"));
            Assert.Contains(AnalysisService.MeltazoStraightness, m_api.BrowseAnalyses(" atb "));

            Assert.NotEmpty(m_api.BrowseFeatures(AnalysisService.Iso230Part2));

            // A linear test passes the module's straightness specification and then meets its licence
            // specification, which stays in force: the licence stand-in refuses (the analysis itself is
            // tested behind it, in AnalysisModules.Tests).
            var test = Sample();
            Assert.Throws<UnauthorizedAccessException>(() => m_api.Analyse(AnalysisService.Iso230Part2, test, test.Channels.Keys.First(), "micrometres"));
        }

        [Fact]
        public void UnknownAnalysisOrChannelIsRefused()
        {
            Assert.Throws<ArgumentException>(() => m_api.BrowseFeatures("No such analysis"));
            var test = Sample();
            Assert.Throws<ArgumentException>(() => m_api.Analyse("No such analysis", test, test.Channels.Keys.First(), "micrometres"));
            Assert.Throws<ArgumentException>(() => m_api.Analyse(AnalysisService.Iso230Part2, test, "NoChannel", "micrometres"));
            Assert.Throws<ArgumentException>(() => m_api.Analyse(AnalysisService.Iso230Part2, (ITestDocument)null, "ATA", "micrometres"));
        }
    
        [Fact]
        public void CompensationServiceComputesBacklash()
        {
            var c = ApiHost.Container;
            // The repository as AnalysisServiceFactory.CreateCompensationService takes it, by name.
            var service = new ErrorCompensationService(c.Resolve<ITestRepository>(typeof(MongoRepository).FullName), c.Resolve<IUnitService>(), c);
            var test = Sample();
            // Mean reverse (9.6 / 6) minus mean forward (6.6 / 6) reading of the sample test.
            Assert.Equal(0.5, service.ComputeBacklash(test, test.Channels.Keys.First(), 0.001, "micrometres"), 6);
            Assert.Throws<ArgumentException>(() => service.ComputeBacklash(null, "ATA", 0.001, "micrometres"));
        }
    }
}
