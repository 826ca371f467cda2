using System;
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

        // The items the server's parser hands to CheckArguments for a list of numbers: the values
        // with a comma between each two.
        static int CheckNumbers(Command cmd, params double[] values)
        {
            int n = 2 * values.Length - 1;
            var types = new argItemType[n];
            var dbl = new double[n];
            for (int i = 0; i < n; i++)
            {
                types[i] = i % 2 == 0 ? argItemType.ARGDOUBLE : argItemType.ARGCOMMA;
                dbl[i] = i % 2 == 0 ? values[i / 2] : 0;
            }
            return cmd.CheckArguments(n, dbl, new Tuple<int, Type>[n], n, new string[n], types);
        }

        [Fact]
        public void ParsedCommandsKeepTheirArguments()
        {
            var align = new AlignToolCommand(1);
            Assert.Equal(0, CheckNumbers(align, 0, 0, 1, 45));
            Assert.Equal("00001 AlignTool(0.000000000,0.000000000,1.000000000,45.000000)", align.getCommandString());
            Assert.Equal(0, CheckNumbers(align, 0, 0, 1, 1, 0, 0, 30, 60));
            Assert.Equal("00001 AlignTool(0.000000000,0.000000000,1.000000000,1.000000000,0.000000000,0.000000000,30.000000,60.000000)", align.getCommandString());

            Assert.Equal(0, CheckNumbers(new ScanOnLineCommand(2), 0, 0, 0, 10, 0, 0, 0, 0, 1, 0.5));
            var plane = new ScanInPlaneEndIsPlaneCommand(3);
            Assert.Equal(0, CheckNumbers(plane, 0, 0, 0, 0, 0, 1, 1, 0, 0, 0, 0, 1, 0.5, 10, 0, 0, 1, 0, 0, 1, 0, 0, 1));
            Assert.Equal("00003 ScanInPlaneEndIsPlane(0.00000,0.00000,0.00000,0.00000,0.00000,1.00000,1.00000,0.00000,0.00000,"
                + "0.00000,0.00000,1.00000,0.50000,10.00000,0.00000,0.00000,1.00000,0.00000,0.00000,1,0.00000,0.00000,1.00000)", plane.getCommandString());

            // a coordinate-system keyword as the parser's keyword table gives it
            var csy = new SetCoordSystemCommand(4);
            Assert.Equal(0, csy.CheckArguments(1, new double[1], new[] { Tuple.Create((int)coordSysType.PartCsy, typeof(coordSysType)) }, 1, new string[1], new[] { argItemType.ARGKEYWORD }));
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
