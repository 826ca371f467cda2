/*
 * Runs one sign-detection move for an axis. It asks the progress view model for an outward move,
 * records laser readings until movement is detected, then asks for a rewind and records the return
 * readings. During the outward leg it listens for skip and flip events: a flip toggles the machine
 * direction that decides the rewind direction, and a skip cancels an internal token so the method
 * returns early marked as skipped. The result object and the cancellation source are fields that
 * are replaced at the start of each call and shared with the event handlers.
 */
namespace Meltazo.Calibration.Jalvifen.Models.XM60
{
    using System;
    using System.Collections.Generic;
    using System.Diagnostics;
    using System.Linq;
    using System.Threading;
    using System.Threading.Tasks;
    using TaskExtensions = Meltazo.Calibration.TaskExtensions;
    using System.Windows.Media.Media3D;
    using Infrastructure;
    using Microsoft.Practices.Prism.PubSubEvents;
    using Meltazo.Calibration.Jalvifen.Views.XM60;

    public class XM60AxisSignDetector
    {
        /// <summary>
        /// Only a skip event cancels this source, which is how a user skip is told apart from
        /// cancellation by the caller.
        /// </summary>
        private CancellationTokenSource m_cts;
        private IEventAggregator m_eventAggregator;
        private IXM60LaserSystem m_laser;
        private IDisplaySignDetectionProgressViewModel m_progress;
        private XM60AxisSignResult m_result;

        public XM60AxisSignDetector(IXM60LaserSystem laser, IDisplaySignDetectionProgressViewModel progress, IEventAggregator eventAggregator)
        {
            Guard.ArgumentNotNull(laser);
            Guard.ArgumentNotNull(progress);
            Guard.ArgumentNotNull(eventAggregator);
            m_laser = laser;
            m_progress = progress;
            m_eventAggregator = eventAggregator;
        }

        internal async Task<XM60AxisSignResult> DetectSignForAnAxis(string axis, Point3D home, double threshold, CancellationToken token)
        {
            // Starts positive, and each flip event toggles it.
            m_result = new XM60AxisSignResult { MachineDirection = DirectionSense.Positive };
            m_cts = new CancellationTokenSource();
            // Movement detection waits on this linked token, so either a skip or the caller can
            // stop it.
            var linkedToken = CancellationTokenSource.CreateLinkedTokenSource(m_cts.Token, token);
            m_eventAggregator.GetEvent<SkipXM60SignDetectionStep>().Subscribe(HandleSkipSignDetectionStep);
            m_eventAggregator.GetEvent<FlipXM60SignDetectionStep>().Subscribe(HandleFlipSignDetectionStep);
            m_progress.RequestAxisMove(axis, DirectionSense.Positive);

            var nominalDirection = new Vector3D();
            try
            {
                // The first reading waits on the caller's token only, not on the linked one.
                var firstReading = await TaskExtensions.ConfigureAwaitWithDefault(
                    m_laser.TriggerOnNextReadingAsync(token));

                var readings = await TaskExtensions.ConfigureAwaitWithDefault(
                    m_laser.DetectMovementAsync(home, threshold, linkedToken.Token));

                // When detection returns fewer than two readings, the first reading is placed at
                // the front of the list before the direction is calculated.
                if (readings.Count < 2)
                {
                    readings.Insert(0, firstReading);
                }
                m_result.OutwardReadings.AddRange(readings);
                nominalDirection = XM60VectorCalculator.DetermineNominalDirection(readings);
            }
            catch (OperationCanceledException)
            {
                // Caller cancellation propagates. A skip has already set IsSkipped, so its
                // cancellation is swallowed here.
                if (!m_cts.IsCancellationRequested)
                {
                    throw;
                }
                // if this is user initiated, then we also have a flip or skip flag, so there's no more to do
            }
            finally
            {
                // Handlers are removed whether the leg finished, was skipped or failed, so later
                // flip or skip events have no effect on this call.
                m_eventAggregator.GetEvent<SkipXM60SignDetectionStep>().Unsubscribe(HandleSkipSignDetectionStep);
                m_eventAggregator.GetEvent<FlipXM60SignDetectionStep>().Unsubscribe(HandleFlipSignDetectionStep);
            }

            if (!m_cts.IsCancellationRequested)
            {
                try
                {
                    // The rewind goes opposite to the machine direction: with no flips it is
                    // Negative, and after one flip it is Positive.
                    var direction = OppositeDirection(m_result.MachineDirection);
                    m_progress.RequestAxisRewind(axis, direction);

                    // Rewind detection uses a fifth of the movement threshold (5 becomes 1)
                    // together with the nominal direction from the outward leg.
                    var readings = await TaskExtensions.ConfigureAwaitWithDefault(
                        m_laser.WaitForRewindAsync(home, (threshold * 0.2), nominalDirection, token));
                    m_result.ReturnReadings.AddRange(readings);
                    m_result.ActualDirection = DetermineActualDirection(m_result.OutwardReadings, m_result.ReturnReadings);
                    m_result.IsSkipped = false;
                }
                catch (OperationCanceledException)
                {
                    if (!m_cts.IsCancellationRequested)
                        throw;
                }
            }

            // This returns the object held in m_result; a later call replaces the field but not
            // the object already returned.
            return m_result;
        }

        private void HandleFlipSignDetectionStep(EventArgs obj)
        {
            m_result.MachineDirection = OppositeDirection(m_result.MachineDirection);
        }

        private void HandleSkipSignDetectionStep(EventArgs obj)
        {
            m_result.IsSkipped = true;
            // The result is marked skipped before cancelling, so the catch in DetectSignForAnAxis
            // finds the flag already set.
            m_cts.Cancel();
        }

        private static DirectionSense OppositeDirection(DirectionSense direction)
        {
            return direction == DirectionSense.Positive ? DirectionSense.Negative : DirectionSense.Positive;
        }

        /// <summary>
        ///     Determines the actual move direction given the entire set of readings for sign detection.
        ///     The resultant vector is rounded to align with an axis.
        /// </summary>
        /// <param name="outwardReadings">Readings recorded on the outward leg of the move</param>
        /// <param name="returnReadings">Readings recorded on the return leg of the move</param>
        private static Vector3D DetermineActualDirection(
            List<XM60Reading> outwardReadings,
            List<XM60Reading> returnReadings)
        {
            var allReadings = new List<XM60Reading>();
            allReadings.AddRange(outwardReadings);
            allReadings.AddRange(returnReadings);
            // The least-squares fit over both legs is only traced; the returned vector comes from
            // the outward leg's end points.
            var actualMove = XM60VectorCalculator.LeastSquaresFit(allReadings);
            Trace.WriteLine("Sign detection fitted move: " + actualMove.ToString());

            // calculate the quadrant that most closely aligns with the start and the end of the outward move
            // this is so that, for example, if the third axis has a falsely big angular it isn't accepted as
            // part of the sign detection move. This happens sometimes with axis 3 
            var endToEndVector = outwardReadings.Last().ToPoint3D() - outwardReadings.First().ToPoint3D();
            // Keeps only the sign of the largest component of the outward end-to-end vector, so
            // (0.1, -5, 0.3) gives (0, -1, 0). Ties go to Y over X and to Z over Y, and an empty
            // outward list throws at First and Last.
            var absX = Math.Abs(endToEndVector.X);
            var absY = Math.Abs(endToEndVector.Y);
            var absZ = Math.Abs(endToEndVector.Z);
            Vector3D vector;
            if (absX > absY)
            {
                if (absX > absZ)
                {
                    vector = new Vector3D(Math.Sign(endToEndVector.X), 0, 0);
                }
                else
                {
                    vector = new Vector3D(0, 0, Math.Sign(endToEndVector.Z));
                }
            }
            else
            {
                if (absY > absZ)
                {
                    vector = new Vector3D(0, Math.Sign(endToEndVector.Y), 0);
                }
                else
                {
                    // A zero end-to-end vector ends up here and yields (0, 0, 0), since
                    // Math.Sign(0) is 0.
                    vector = new Vector3D(0, 0, Math.Sign(endToEndVector.Z));
                }
            }
            Trace.WriteLine("Sign detection - rounded move: " + vector.ToString());
            return vector;
        }
    }
}
