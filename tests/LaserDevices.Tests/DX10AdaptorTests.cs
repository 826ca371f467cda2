/*
 * Exercises the laser adaptor and its helpers with no laser attached. It checks the reported
 * status, the measurement mode and material compensation state, trigger arming, weather-station
 * reading validity, and the COMException messages for refused calls.
 */
using System.Runtime.InteropServices;
using Meltazo.Calibration.XLLaserSystem.Compensation;
using Meltazo.Calibration.XLLaserSystem.DX10Sdk;
using Xunit;

namespace LaserDevices.Tests
{
    // The adaptor as the CAA wizard drives it. Connecting goes through the Windows device list
    // (setupapi), which this machine lacks, so these calls are the ones made around a connection.
    public class DX10AdaptorTests
    {
        [Fact]
        public void WizardModeAndCompensationCallsReachTheLaserChain()
        {
            using (var dx10 = new ComDX10Adaptor())
            {
                // With nothing connected, the status must include NotResponding.
                Assert.True(dx10.XL10Status.HasFlag(XLStatus.NotResponding));
                dx10.MeasurementMode = MeasurementModeKind.LinearPlane;
                Assert.Equal(MeasurementModeKind.LinearPlane, dx10.MeasurementMode);
                Assert.Equal(0.5, dx10.OpticsFactor, 9);

                // Resetting turns automatic compensation Off, which allows the manual
                // UpdateMatComp2 call that is refused while the mode is Full.
                dx10.ResetCompensation();
                Assert.Equal(AutoCompensationModeKind.Off, dx10.AutoCompensationMode);
                Assert.Equal(0.0, dx10.MatCompFactor, 12);
                dx10.ExpansionCoefficient = 11.5;
                dx10.UpdateMatComp2(25.0);
                // For the argument 25.0 and a coefficient of 11.5 in millionths, the expected
                // factor is 5 × 11.5e-6 = 5.75e-5, checked to 12 decimals.
                Assert.Equal(5 * 11.5e-6, dx10.MatCompFactor, 12);
            }
        }

        [Fact]
        public void SignalStrengthTriggerArmsAndDisarmsWhileTheLaserIsNotConnected()
        {
            var laser = new Meltazo.Calibration.XLLaserSystem.Laser.XLInstrument();
            var trigger = new Meltazo.Calibration.XLLaserSystem.Laser.XLTriggerFactory(laser).CreateSignalStrengthTrigger();
            // Arming sets IgnoreLatchedBeamLoss on the instrument and disarming clears it, even
            // though no laser is connected.
            trigger.Arm();
            Assert.True(laser.IgnoreLatchedBeamLoss);
            trigger.Disarm();
            Assert.False(laser.IgnoreLatchedBeamLoss);
        }

        [Fact]
        public void WeatherStationReadingsAreNotValidBeforeTheFirstUpdateNorOnceUnavailable()
        {
            var station = new XCWeatherStation();
            // Every reading starts out invalid until a first update arrives.
            Assert.False(station.AirTemperature.Valid);
            Assert.False(station.AirPressure.Valid);
            Assert.False(station.MaterialTemperature[0].Valid);
            Assert.False(station.AirHumidity.Valid);
            Assert.False(station.PartialPressureOfWaterVapor.Valid);

            var humidity = (XCHumiditySensor)station.Sensors["RH"];
            // After the sensor is marked unavailable, both its derived humidity readings must be
            // invalid.
            humidity.MakeSensorUnavailable();
            Assert.False(humidity.PartialPressureOfWaterVapor.Valid);
            Assert.False(humidity.RelativeHumidity.Valid);
        }

        [Fact]
        public void RefusedCallsReportWhy()
        {
            using (var dx10 = new ComDX10Adaptor())
            {
                CountStatus status;
                // The message text is compared exactly, so changing the wording breaks this test.
                Assert.Equal("The laser is not connected.", Assert.Throws<COMException>(() => dx10.GetLaserMeasurement(out status)).Message);
                Assert.Throws<COMException>(() => dx10.Datum());
                Assert.Throws<COMException>(() => dx10.UpdateMatComp2(25.0)); // automatic compensation is Full

                // Switching to Angular changes automatic compensation to Air, and in that mode
                // setting Full is refused.
                dx10.MeasurementMode = MeasurementModeKind.Angular;
                Assert.Equal(AutoCompensationModeKind.Air, dx10.AutoCompensationMode);
                Assert.Throws<COMException>(() => dx10.AutoCompensationMode = AutoCompensationModeKind.Full);
            }
        }
    }
}
