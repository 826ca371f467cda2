/*
 * Checks that ISO10360Test and ZRZTest each take every manually delivered point exactly once and
 * in order. A second thread delivers the points into the same private queue that
 * WaitForManualPoints drains.
 */
using System;
using System.Collections.Generic;
using System.Reflection;
using System.Threading;
using Vallerix.Cmm.Driver.Interface.v400;
using Vallerix.Cmm.Server.Calibration;
using Vallerix.Cmm.Server.Devices.Interface;
using Vallerix.Cmm.Server.ISO10360Test;
using Vallerix.Collections;
using Xunit;

// 076's ISO 10360 and ZRZ tests: points come in on the delivery thread while the test task takes
// them from the same queue.
public class MeasurementQueueTests
{
    const int N = 100000;

    [Fact]
    public void ManualPointsDeliveredOnAnotherThreadAreEachTakenOnceInOrder()
    {
        var iso = new ISO10360Test();
        TakeAll(iso, iso.i_CompensatedPoints, (q, b, ct) => iso.WaitForManualPoints(N, ref q, ref b, ct) == ISO10360_RETURN_CODE.Okay);
        var zrz = new ZRZTest();
        TakeAll(zrz, zrz.i_CompensatedPoints, (q, b, ct) => zrz.WaitForManualPoints(N, ref q, ref b, ct) == ZRZ_RETURN_CODE.NO_ERROR);
    }

    static void TakeAll(object test, Action<int, CALIB_RETURN_CODE, tProbePoint[]> deliver, Func<Queue<TactileData>, TMeasuredPointList, CancellationToken, bool> take)
    {
        // Reads the private compensatedDataQ field by reflection, so the test can check at the end
        // that the queue was fully drained.
        var q = (Queue<TactileData>)test.GetType().GetField("compensatedDataQ", BindingFlags.NonPublic | BindingFlags.Instance).GetValue(test);
        var basket = new TMeasuredPointList();
        // Each delivery carries one point whose X equals its index, so order can be checked
        // through Location.x later.
        var producer = new Thread(() => { for (int i = 0; i < N; i++) deliver(-1, CALIB_RETURN_CODE.CALIB_DONE, new[] { new tProbePoint { X = i } }); });
        producer.Start();
        // The wait is cancelled after 20 s, so a lost point fails the test instead of hanging it.
        using (var cts = new CancellationTokenSource(20000))
            Assert.True(take(q, basket, cts.Token));
        producer.Join();
        Assert.Equal(N, basket.Count);
        for (int i = 0; i < N; i++)
            Assert.Equal(i, basket[i].Location.x);
        // Delivered points that were never taken would stay in the queue.
        Assert.Empty(q);
    }
}
