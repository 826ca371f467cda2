/*
 * Drives the rig's laser system through reading, datum, sign toggling and unplugging, and checks
 * the monitor view model's connection and calibration status along the way.
 */
using System;
using System.Threading;
using System.Threading.Tasks;
using Meltazo.Calibration;
using Meltazo.Calibration.Devices.XL;
using Meltazo.Calibration.Jalvifen.Models;
using Meltazo.Calibration.Jalvifen.ViewModels;
using Microsoft.Practices.Prism.PubSubEvents;
using Xunit;

namespace Capture.Tests
{
    // Job 4: live status and readout on the XL80 stand-in - reading, datum, sign, signal strength, connection.
    // (The readout view model itself needs the WPF interaction service; it shows these laser-system values.)
    [Collection("Settings.Default")]
    public class LiveStatusTests
    {
        /// <summary>
        /// Polls the condition every 10 ms up to 300 times, about three seconds, and then asserts
        /// it. A condition that never holds fails the test instead of hanging it.
        /// </summary>
        private static async Task Until(Func<bool> condition)
        {
            for (int i = 0; i < 300 && !condition(); i++) await Task.Delay(10);
            Assert.True(condition());
        }

        [Fact]
        public async Task ReadingFollowsDatumAndSignAndStatusFollowsTheCable()
        {
            // A plain context posts continuations to the thread pool.
            SynchronizationContext.SetSynchronizationContext(new SynchronizationContext());
            var rig = await new TestRunnerTests.Rig().Start("TimeBased");
            var monitor = new MonitorXLViewModel(rig.System, new EventAggregator());
            var laser = rig.System;
            Assert.Equal(ConnectionStatus.Connected, monitor.ConnectionStatus);
            // The date comes from the instrument string set in Rig.Start. It lies in the past, so
            // the status is Expired.
            Assert.Equal(new DateTime(2020, 1, 2), monitor.CalibrationDate);
            Assert.Equal(CalibrationStatus.Expired, monitor.CalibrationStatus);
            using (var streaming = new CancellationTokenSource())
            {
                // The stream sends this position in every packet, so setting it first makes the
                // first reading nonzero.
                rig.Position = 16384;
                rig.Stream(streaming.Token);
                await Until(() => laser.LatestReading > 0);
                Assert.Equal(141, laser.SignalStrength);
                Assert.True(laser.IsReady);

                laser.Datum();
                await Until(() => laser.LatestReading == 0);
                rig.Position = 2 * 16384;
                await Until(() => laser.LatestReading > 0);
                var moved = laser.LatestReading;
                laser.ToggleSign();
                // After toggling, the reading must equal the negated moved value to within a
                // relative 1e-9.
                await Until(() => Math.Abs(laser.LatestReading + moved) <= 1e-9 * moved);
                streaming.Cancel();
            }

            rig.Laser.Unplug();
            rig.Paths.Detach(XL80DevicePathEnumerator.DriverInterfaceGuid, "xl80");
            await Until(() => monitor.ConnectionStatus == ConnectionStatus.Detached);
            Assert.False(laser.IsReady);
        }
    }
}
