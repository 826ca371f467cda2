using System;
using System.Linq;
using Meltazo.Calibration.Valrevia.Api;
using Xunit;
using Xunit.Abstractions;

namespace AnalysisApp.Tests
{
    public class ProbeTests
    {
        private readonly ITestOutputHelper m_out;
        public ProbeTests(ITestOutputHelper o) { m_out = o; }

        [Fact]
        public void Probe()
        {
            try
            {
                var s = AnalysisServiceFactory.Create();
                m_out.WriteLine(string.Join(",", s.BrowseAnalyses("ATA")));
            }
            catch (Exception e) { m_out.WriteLine(e.ToString()); throw; }
        }
    }
}
