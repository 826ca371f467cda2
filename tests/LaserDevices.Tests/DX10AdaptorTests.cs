using System;
using Meltazo.Calibration.XLLaserSystem.DX10Sdk;
using Xunit;
using Xunit.Abstractions;

namespace LaserDevices.Tests
{
    public class DX10AdaptorTests
    {
        private readonly ITestOutputHelper m_out;
        public DX10AdaptorTests(ITestOutputHelper o) { m_out = o; }

        [Fact]
        public void Probe()
        {
            var dx10 = new ComDX10Adaptor();
            m_out.WriteLine("status " + dx10.XL10Status + " lambda " + dx10.MatCompFactor);
            try { m_out.WriteLine("connect " + dx10.ConnectLaser("")); } catch (Exception e) { m_out.WriteLine(e.ToString()); }
            try { m_out.WriteLine("connect xc " + dx10.ConnectWeatherStation("")); } catch (Exception e) { m_out.WriteLine(e.ToString()); }
            try { CountStatus s; m_out.WriteLine("m " + dx10.GetLaserMeasurement(out s) + " " + s); } catch (Exception e) { m_out.WriteLine(e.ToString()); }
            try { ComSensorStatus s; m_out.WriteLine("t " + dx10.GetAirTemp(out s) + " " + s); } catch (Exception e) { m_out.WriteLine(e.ToString()); }
        }
    }
}
