using Vallerix.Cmm.Server.Devices.Interface;
using Vallerix.Cmm.Server.Interface;
using Xunit;

namespace CmmInterface.Tests
{
    public class DeviceInterfaceTests
    {
        [Fact]
        public void NamesThatCallersExchangeCarryOneValue()
        {
            // The executor returns RET_SUCCESS, the calibrations test for RET_NONE; the device
            // server returns SUCCESS, the I++ server tests for RETURN_OK.
            Assert.Equal(RETURN_CODE.RET_SUCCESS, RETURN_CODE.RET_NONE);
            Assert.Equal(RETURN_CODE.SUCCESS, RETURN_CODE.RETURN_OK);
            // A run without points and a cancelled run reach both acceptance tests as failures.
            Assert.Equal(RETURN_CODE.RET_NO_MEAS, RETURN_CODE.NO_MEASURED_POINTS);
            Assert.Equal(RETURN_CODE.RET_CALL_FAILED, RETURN_CODE.USER_CANCELLED);
            Assert.NotEqual(RETURN_CODE.SUCCESS, RETURN_CODE.rcUnspecified);
            // The calibration server reports CALIB_DONE; the I++ server and the support tool wait
            // for CALIB_FINISH and CAL_CALIBRATION_SUCCESS.
            Assert.Equal(CALIB_RETURN_CODE.CALIB_DONE, CALIB_RETURN_CODE.CALIB_FINISH);
            Assert.Equal(CALIB_RETURN_CODE.CALIB_DONE, CALIB_RETURN_CODE.CAL_CALIBRATION_SUCCESS);
            // The support tool's probe names select the calibration the server runs.
            Assert.Equal(CMM_PROBE_TYPE.PROBE_TYPE_SP600, CMM_PROBE_TYPE.CPT40);
            Assert.Equal(CMM_PROBE_TYPE.PROBE_TYPE_EAGLE_SCAN, CMM_PROBE_TYPE.CPTTLSPX1);
        }

        [Fact]
        public void CoefficientsAreKeptRowByRowAsTheCatalogueStoresThem()
        {
            var pc = tPolynomialCoefficients.Empty();
            Assert.Equal(60, pc.Array.Length);
            pc[3, 2] = 7.5;
            Assert.Equal(7.5, pc.Array[11]);
        }

        [Fact]
        public void CommandsSerializeAsTheServerFrontEndDoes()
        {
            var ser = new System.Xml.Serialization.XmlSerializer(typeof(Command));
            var w = new System.IO.StringWriter();
            ser.Serialize(w, new GoToCommand(5, true, false, false, 1, 0, 0));
            Assert.Contains("GoToCommand", w.ToString());
        }
    }
}
