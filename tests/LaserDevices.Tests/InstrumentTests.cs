/*
 * Drives the XL80, XC80 and XM60 connection stacks against a simulated USB TMC instrument and
 * device-path list. It also tests the trigger detector, the XM60 frame synchronizer, roll
 * calibration and the root search directly. The streaming tests follow a fixed order: connect,
 * start streaming, arm a trigger, wait until the instrument has seen a stream request on the
 * endpoint, and only then push packets. Asynchronous effects are checked through Until, which
 * polls instead of sleeping for a fixed time.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Threading;
using System.Threading.Tasks;
using LaserInstruments;
using Meltazo.Calibration;
using Meltazo.Calibration.Devices.XC;
using Meltazo.Calibration.Devices.XL;
using Meltazo.Calibration.Devices.XM;
using Meltazo.IO;
using Meltazo.IO.ChannelFilters;
using Xunit;

namespace LaserDevices.Tests
{
    public class InstrumentTests
    {
        private const int StreamIn = 0x82;

        /// <summary>
        /// Checks up to 500 times, 10 ms apart (about 5 s), then asserts once more, so a condition
        /// that never holds fails instead of hanging.
        /// </summary>
        private static async Task Until(Func<bool> condition)
        {
            for (int i = 0; i < 500 && !condition(); i++) await Task.Delay(10);
            Assert.True(condition());
        }

        private static Task StreamRequested(UsbTmcInstrument device, int endpoint)
        {
            // Reads the recorded requests under a lock on the list itself. It succeeds once any
            // request has code 128 with this endpoint as its index.
            return Until(() => { lock (device.Requests) return device.Requests.Any(r => r.Request == 128 && r.Index == endpoint); });
        }

        private static byte[] XL80Packets(int count, Func<int, long> position, int signal, XLLaserStatus status)
        {
            // Serialises count packets in index order and concatenates them; only the position
            // varies, while signal and status are the same in each packet.
            return Enumerable.Range(0, count).SelectMany(i => new XL80Packet { FullPosition = position(i), SignalStrength = signal, LaserStatus = status }.GetBytes()).ToArray();
        }

        /// <summary>
        /// Fires when the latest reading reaches Level inclusively, and it never reports a missed
        /// target. So a wait ends only by firing or by failing.
        /// </summary>
        private class LevelTrigger : ITrigger
        {
            public double Level;
            public double TriggeredValue { get; private set; }

            public bool IsTriggerDetected(LaserFrame frame)
            {
                // Records every reading it checks, so after firing, TriggeredValue holds the
                // reading that fired it.
                TriggeredValue = frame.LatestReading;
                return frame.LatestReading >= Level;
            }

            public bool IsTargetMissed(LaserFrame frame) { return false; }
        }

        private static async Task<XLDevice> ConnectXL80(UsbTmcInstrument laser, DevicePaths paths)
        {
            // The path must be attached first so the connector can find the device. The returned
            // device enumerates the same list, which lets a test detach it later.
            paths.Attach(XL80DevicePathEnumerator.DriverInterfaceGuid, "xl80");
            var proxy = await new XL80Connector(new RealDelay(), paths, laser).ConnectAsync();
            return new XLDevice(proxy, new XL80DevicePathEnumerator(paths));
        }

        [Fact]
        public async Task XL80StreamsReadingsTriggersAndClearsErrors()
        {
            var laser = new UsbTmcInstrument(0x14);
            var paths = new DevicePaths();
            using (var device = await ConnectXL80(laser, paths))
            {
                Assert.Contains(laser.Commands, c => c.Key == 0x8000_0008 && c.Value[0] == 0x04); // continuous stream
                device.StartStreaming(ChannelFilter.NullFilter);
                // The trigger is armed before any packets arrive, so every streamed frame is
                // evaluated.
                var trigger = device.TriggerAsync(new LevelTrigger { Level = 2.0 }, CancellationToken.None);
                await StreamRequested(laser, StreamIn);

                // 250 packets fill one read of 2500 frames; 16384 counts make one wavelength.
                laser.Stream(StreamIn, XL80Packets(250, i => i * 1638L, 255, (XLLaserStatus)0x1C00));

                // Packet i sits at i × 1638 counts. Packet 20 is at 32760 counts, just under two
                // wavelengths, so packet 21 at 34398 counts (about 2.0995) is the first to reach
                // 2.0.
                Assert.InRange(await trigger, 2.0, 2.1);
                await Until(() => device.SignalStrength == 141);
                device.ClearErrors();
                Assert.Contains(laser.Commands, c => c.Key == 0x8000_0011);
            }
        }

        [Fact]
        public async Task XL80TriggerFailsOnBeamLossAndWhenUnplugged()
        {
            var laser = new UsbTmcInstrument(0x14);
            var paths = new DevicePaths();
            using (var device = await ConnectXL80(laser, paths))
            {
                device.StartStreaming(ChannelFilter.NullFilter);
                var trigger = device.TriggerAsync(new LevelTrigger { Level = 1e9 }, CancellationToken.None);
                await StreamRequested(laser, StreamIn);
                // Position 0 never reaches the 1e9 level, so the trigger can end only through the
                // BeamLoss bit, and it must fail.
                laser.Stream(StreamIn, XL80Packets(250, i => 0, 0, (XLLaserStatus)0x1C00 | XLLaserStatus.BeamLoss));
                await Assert.ThrowsAnyAsync<Exception>(() => trigger);

                // This wait starts before the unplug; unplugging the instrument and detaching its
                // path must fail it and leave the device Detached.
                var waiting = device.TriggerAsync(new LevelTrigger { Level = 1e9 }, CancellationToken.None);
                laser.Unplug();
                paths.Detach(XL80DevicePathEnumerator.DriverInterfaceGuid, "xl80");
                await Assert.ThrowsAnyAsync<Exception>(() => waiting);
                Assert.Equal(ConnectionStatus.Detached, device.ConnectionStatus);
            }
        }

        [Fact]
        public async Task XL80ReportsAnErrorWhenItsStreamFailsAndStillStops()
        {
            var laser = new UsbTmcInstrument(0x14);
            using (var device = await ConnectXL80(laser, new DevicePaths()))
            {
                // TrySetResult keeps only the first status change; later events are ignored.
                var changed = new TaskCompletionSource<ConnectionStatus>();
                device.ConnectionStatusChanged += (s, e) => changed.TrySetResult(e.ConnectionStatus);
                device.StartStreaming(ChannelFilter.NullFilter);
                await StreamRequested(laser, StreamIn);
                laser.Send(StreamIn, new byte[12]); // a transfer out of sequence: tag 0 where 1 is due
                // The 3 s delay bounds the wait; Assert.Same checks that the status change won the
                // race.
                Assert.Same(changed.Task, await Task.WhenAny(changed.Task, Task.Delay(3000)));
                Assert.Equal(ConnectionStatus.Error, device.ConnectionStatus);
                // Stopping must still return after the stream has failed.
                device.StopStreaming();
            }
        }

        [Fact]
        public async Task TriggerIsNotCancelledByAnEarlierWaitsTokenAndFailsWhenTheLaserIsNotAvailable()
        {
            // The detector is fed frames directly through Process, with no device involved.
            var detector = new TriggerDetector();
            var first = new CancellationTokenSource();
            var done = detector.TriggerAsync(new LevelTrigger { Level = 1.0 }, first.Token);
            // A reading of 2.0 meets the 1.0 level, so the first wait completes with 2.0.
            detector.Process(new LaserFrame { LatestReading = 2.0 });
            Assert.Equal(2.0, await done);

            var pending = detector.TriggerAsync(new LevelTrigger { Level = 1.0 }, CancellationToken.None);
            // Cancelling the finished wait's token must not touch the new wait, which uses its own
            // token.
            first.Cancel();
            Assert.False(pending.IsCompleted);

            // The reading would meet the level, but the NotAvailable status makes the wait throw
            // TriggerFailedException.
            detector.Process(new LaserFrame { LatestReading = 2.0, LaserErrorStatus = Meltazo.Calibration.Laser.LaserErrorStatus.NotAvailable });
            await Assert.ThrowsAsync<Meltazo.Calibration.Devices.Infrastructure.TriggerFailedException>(() => pending);
        }

        /// <summary>
        /// Builds a 20-byte sensor reply: port status at byte 5, offset as a 16-bit value at 12 and
        /// the reading at 18. BitConverter writes both in machine byte order, and values outside
        /// the short range wrap.
        /// </summary>
        private static byte[] Rcu(int reading, int offset = 0, int portStatus = 0)
        {
            var b = new byte[20];
            b[5] = (byte)portStatus;
            b[8] = 1; b[10] = 0x40;  // network address: serial number A00001
            BitConverter.GetBytes((short)offset).CopyTo(b, 12);
            BitConverter.GetBytes((short)reading).CopyTo(b, 18);
            return b;
        }

        private static UsbTmcInstrument XC80()
        {
            var xc = new UsbTmcInstrument((ushort)XCProductId.XC80);
            xc.Strings[1] = "Meltazo";
            xc.Strings[2] = "Meltazo XC-80";
            xc.Strings[3] = "X123";
            xc.Strings[4] = "2024-03-01";
            xc.Responses[3] = new byte[8];
            xc.Responses[0x10] = Rcu(2560);          // air 20.0 C (7.8125 mK steps)
            xc.Responses[0x14] = Rcu(21450);         // 101325 Pa
            // 2600 steps of 7.8125 mK is 20.3125 C; the offset of 8 adds 8 more steps (0.0625 C),
            // giving the 20.375 asserted below.
            xc.Responses[0x11] = Rcu(2600, 8);       // material 1: 20.375 C
            xc.Responses[0x12] = Rcu(0, 0, 2);       // material 2: no response
            xc.Responses[0x13] = Rcu(2560);
            var rh = new byte[20];
            rh[5] = 0;                                          // port code 0: the reading is usable
            BitConverter.GetBytes((short)6096).CopyTo(rh, 12);  // SOt
            BitConverter.GetBytes((short)1100).CopyTo(rh, 18);  // SOrh
            xc.Responses[0x15] = rh;
            return xc;
        }

        [Fact]
        public async Task XC80ReadsAirAndMaterialTemperaturesAndFollowsNotifications()
        {
            var xc = XC80();
            var paths = new DevicePaths();
            paths.Attach(XCDevicePathEnumerator.XCDriverInterfaceGuid, "xc80");
            // Initialize is called before any reading is checked, so the values come from the
            // canned responses above.
            var proxy = await new XC80Connector(new RealTimer(), paths, xc).ConnectAsync();
            var device = new XCDevice(proxy, new XCDevicePathEnumerator(paths));
            device.Initialize();

            Assert.Equal(ConnectionStatus.Connected, device.ConnectionStatus);
            Assert.Equal("X123", device.SerialNumber);
            Assert.Equal(20.0, device.AirTemperature.ValueOf, 6);
            Assert.Equal(101325.0, device.AirPressure.ValueOf, 6);
            Assert.Equal(20.375, device.MaterialTemperature1.ValueOf, 6);
            Assert.False(device.MaterialTemperature2.Valid);
            // The local humidity sensor's raw values give the water vapour, and with the air temperature the humidity.
            Assert.Equal(913.13, device.PartialPressureOfWaterVapor.ValueOf, 2);
            Assert.Equal(39.04, device.AirHumidity.ValueOf, 2); // at the air sensor's 20.0 C

            var updated = new TaskCompletionSource<double>();
            device.SensorUpdated += (s, e) => { if (e.SensorName == "MaterialTemperature1") updated.TrySetResult(e.Reading.ValueOf); };
            // The response is replaced before the notification so the re-read returns it: 2688 ×
            // 7.8125 mK = 21.0 C.
            xc.Responses[0x11] = Rcu(2688);
            xc.Send(0x82, new byte[] { 0, (byte)XCPortNumber.PORT_MT1 });
            Assert.Equal(21.0, await updated.Task, 6);
        }

        [Fact]
        public async Task XC80ReportsNotConnectedWhenItsNotificationReadFails()
        {
            var xc = XC80();
            var paths = new DevicePaths();
            paths.Attach(XCDevicePathEnumerator.XCDriverInterfaceGuid, "xc80");
            var proxy = await new XC80Connector(new RealTimer(), paths, xc).ConnectAsync();
            var device = new XCDevice(proxy, new XCDevicePathEnumerator(paths));
            device.Initialize();

            // The notification read is pending before the unplug, so the unplug is what ends it.
            var waiting = proxy.AwaitNotification();
            xc.Unplug();
            await Assert.ThrowsAnyAsync<Exception>(() => waiting);   // not a notification on port 0
            // The status change follows the failed read asynchronously, so the test polls for it.
            await Until(() => device.ConnectionStatus == ConnectionStatus.NotConnected);
        }

        [Fact]
        public async Task XC80ConnectorIgnoresAnXC30()
        {
            var xc = XC80();
            // Only the product ID differs from a working XC80, so the connector must still be
            // waiting after 300 ms.
            xc.ProductId = (ushort)XCProductId.XC30;
            var paths = new DevicePaths();
            paths.Attach(XCDevicePathEnumerator.XCDriverInterfaceGuid, "xc30");
            var connecting = new XC80Connector(new RealTimer(), paths, xc).ConnectAsync();
            await Task.Delay(300);
            Assert.False(connecting.IsCompleted);
        }

        /// <summary>Loses the first query request, as a device that answers too late.</summary>
        private class LateOnce : UsbTmcInstrument, Meltazo.IO.Usb.IWritePipe
        {
            private Meltazo.IO.Usb.IWritePipe m_out;
            private bool m_lost;
            public LateOnce() : base(0x14) { }
            public override Meltazo.IO.Usb.IWritePipe CreateWriter(string path, int address, int size) { m_out = base.CreateWriter(path, address, size); return this; }
            public int EndpointAddress { get { return 1; } }
            public void Bind() { }
            public void Unbind() { }
            public void ResetPipe() { }
            public void AbortPipe() { }
            public bool IsHalted() { return false; }
            public void ClearHalt() { }
            /// <summary>
            /// Only the first buffer starting with 2 is dropped; once m_lost is set, all later
            /// writes reach the device.
            /// </summary>
            public void Write(byte[] buffer, int offset, int count) { if (buffer[offset] == 2 && !m_lost) m_lost = true; else m_out.Write(buffer, offset, count); }
            public Task WriteAsync(byte[] buffer, int offset, int count, CancellationToken token) { throw new NotSupportedException(); }
            public Task WriteAsync(byte[] buffer, int offset, int count) { throw new NotSupportedException(); }
        }

        [Fact]
        public void QueryAfterATimedOutQueryReadsItsOwnReply()
        {
            var laser = new LateOnce();
            // The reply to command 7 begins with 7, so a leftover answer to command 6 would be
            // detected.
            laser.Responses[7] = new byte[] { 7, 0, 0, 0 };
            var usb = new Meltazo.Calibration.Devices.Infrastructure.UsbTmcInterface(LittleEndianMarshaler.CreateInstance());
            usb.Initialize(laser, "xl80");
            usb.SendDeviceDependentCommand(6);
            // The dropped request means no reply arrives, and the read times out.
            Assert.Throws<TimeoutException>(() => usb.ReadDeviceDependentResponse(new byte[4], 0, 4));

            // The second query must read its own reply, not anything queued from the first.
            usb.SendDeviceDependentCommand(7);
            var reply = new byte[4];
            usb.ReadDeviceDependentResponse(reply, 0, 4);
            Assert.Equal(7, reply[0]);
        }

        private static UsbTmcInstrument XM60()
        {
            return new UsbTmcInstrument(0x2f) { SyncPacketOnOpen = true };
        }

        [Fact]
        public async Task XM60StreamsLaunchAndReceiverPacketsIntoSynchronisedFrames()
        {
            var xm = XM60();
            var paths = new DevicePaths();
            paths.Attach(XM60DevicePathEnumerator.DriverInterfaceGuid, "xm60");
            // The reactor's loop runs before connecting and is disposed last, after the streams
            // and proxy are closed.
            var reactor = new Reactor();
            reactor.RunEventLoop();
            var proxy = await new XM60Connector(paths, xm, reactor).ConnectAsync();
            var le = LittleEndianMarshaler.CreateInstance();
            var cts = new CancellationTokenSource();
            var streams = new[] { proxy.StartLaunchStreamAsync(cts.Token), proxy.StartReceiverStreamAsync(cts.Token) };
            await StreamRequested(xm, 0x82);
            await StreamRequested(xm, 0x86);
            // Synchronize is called only after both stream requests are seen; the check below
            // looks for the command it sends.
            proxy.Synchronize();
            Assert.Contains(xm.Commands, c => c.Key == 0x80000001);

            // Launch packets carry sync counts 10 to 13 with distances 0, 100, 200 and 300.
            // Receiver packets carry sync counts 11 to 13 with roll 1 to 3.
            xm.Stream(0x82, Enumerable.Range(0, 4).SelectMany(i => LaunchPacketDecoder.Serialize(le, new LaunchPacket { CountA = 100 * i, SyncCount = (ushort)(10 + i) })).ToArray());
            xm.Stream(0x86, Enumerable.Range(1, 3).SelectMany(i => ReceiverPacketDecoder.Serialize(le, new ReceiverPacket { Roll = (short)i, SyncCount = (ushort)(10 + i) })).ToArray());
            var launch = new LaunchPacket[4];
            var receiver = new ReceiverPacket[3];
            Assert.Equal(4, await proxy.ReadLaunchStreamAsync(launch, 0, 4));
            Assert.Equal(3, await proxy.ReadReceiverStreamAsync(receiver, 0, 3));

            var frames = new List<XM60Frame>();
            var synchronizer = new XM60FrameSynchronizer(frames.Add);
            Func<ReceiverPacket, XM60ReceiverFrame> received = p => new XM60ReceiverFrame { Roll = p.Roll, SyncCount = p.SyncCount, Status = p.Status };
            // Receiver 11 arrives before all launches, and receivers 12 and 13 after, so pairing
            // must not depend on arrival order.
            synchronizer.Process(received(receiver[0]));
            foreach (var p in launch) synchronizer.Process(new XM60LaunchFrame { Distance = p.CountA, SyncCount = p.SyncCount, Status = p.Status });
            foreach (var p in receiver.Skip(1)) synchronizer.Process(received(p));

            // Launch 10 has no receiver partner; launches 11-13 pair with receivers 11-13.
            Assert.Equal(new[] { 0.0, 100, 200, 300 }, frames.Select(f => f.Distance));
            Assert.Equal(ReceiverStatus.NotAvailable, frames[0].ReceiverStatus);
            Assert.False(frames[0].IsSynchronized);
            Assert.Equal(new[] { 1.0, 2, 3 }, frames.Skip(1).Select(f => f.Roll));
            Assert.True(frames.Skip(1).All(f => f.IsSynchronized));
            cts.Cancel();
            proxy.Close();
            reactor.Dispose();
        }

        [Fact]
        public void SynchronizerFallsBackWhenCountsDisagreeOrTheReceiverFallsSilent()
        {
            var frames = new List<XM60Frame>();
            var synchronizer = new XM60FrameSynchronizer(frames.Add);
            // Equal sync counts pair up, so the synchronizer reports synchronized.
            synchronizer.Process(new XM60ReceiverFrame { SyncCount = 1 });
            synchronizer.Process(new XM60LaunchFrame { SyncCount = 1 });
            Assert.True(synchronizer.IsSynchronized);

            // Receiver 5 against launch 2 drops synchronization, and the emitted frame is
            // unsynchronized.
            synchronizer.Process(new XM60ReceiverFrame { SyncCount = 5 });
            synchronizer.Process(new XM60LaunchFrame { SyncCount = 2 });
            Assert.False(synchronizer.IsSynchronized);
            Assert.False(frames.Last().IsSynchronized);

            // Frames from a receiver that lags one behind pair up again.
            synchronizer.Process(new XM60LaunchFrame { SyncCount = 3 });
            synchronizer.Process(new XM60ReceiverFrame { SyncCount = 3 });
            Assert.True(synchronizer.IsSynchronized);
            // 201 launches (4 to 204) arrive with no receiver frame, after which synchronization
            // is lost and frames report the receiver NotAvailable.
            for (int i = 4; i < 205; i++) synchronizer.Process(new XM60LaunchFrame { SyncCount = i });
            Assert.False(synchronizer.IsSynchronized);
            Assert.Equal(ReceiverStatus.NotAvailable, frames.Last().ReceiverStatus);
        }

        [Fact]
        public void RollCalibratorScalesTheRollDifferenceBySumOfIntensities()
        {
            var calibrator = new Meltazo.Calibration.Devices.XM.RollTuning.RollCalibrator();
            var sample = new Meltazo.Calibration.Devices.XM.RollTuning.RollSample { I1 = 700, I2 = 700, RollDifference = 10 };
            Assert.Equal(6.0, calibrator.CalculateCalibratedRoll(sample, 4), 9);
            // Gain imbalance is the difference of the intensities over their sum: (800 − 600) /
            // (600 + 800) = 200 / 1400.
            Assert.Equal(200.0 / 1400, calibrator.CalculateGainImbalance(600, 800), 9);
        }

        /// <summary>
        /// Evaluates the function synchronously, so each search is deterministic.
        /// </summary>
        private class RootSearch : Meltazo.Calibration.Devices.XM.RollTuning.RootFindingProcedure
        {
            public Func<int, double> Function;

            public override Task<double> CalculateValue(int input, CancellationToken token)
            {
                return Task.FromResult(Function(input));
            }
        }

        [Fact]
        public async Task RootSearchRefusesABoundThatNoLongerBracketsTheRootOnALaterCall()
        {
            // f(x) = x − 30 is −30 at 0, 70 at 100 and 20 at the start of 50, so the bounds
            // bracket the only root, 30.
            var search = new RootSearch { Function = x => x - 30, MinBoundary = 0, MaxBoundary = 100, InputToFunction = 50, MaximumIterations = 20, ConvergenceRange = 0.5 };
            Assert.Equal(30, await search.FindRoot(CancellationToken.None));

            // The response has moved: positive from 0 to 100, so no root lies between the bounds.
            search.Function = x => x + 10;
            // The start is set again so the second search begins at 50 with the same bounds; x +
            // 10 is positive from 10 to 110, so no root is bracketed.
            search.InputToFunction = 50;
            await Assert.ThrowsAsync<Meltazo.Calibration.Devices.XM.RollTuning.RootNotWithinBracketingIntervalException>(() => search.FindRoot(CancellationToken.None));
        }
    }
}
