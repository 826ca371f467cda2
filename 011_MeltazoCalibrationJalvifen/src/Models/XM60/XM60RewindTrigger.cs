namespace Meltazo.Calibration.Jalvifen.Models.XM60
{
    using System;
    using System.Collections.Generic;
    using System.Windows.Media.Media3D;

    /// <summary>
    /// Returns the point when the rewind motion is "towards home", i.e. stop when you get within the
    /// specified threshold towards the home position from where the movement started.
    /// </summary>
    public class XM60RewindTrigger
        : IXM60Trigger
    {
        private double m_threshold;
        private Point3D m_home;
        private bool m_hasTriggered;

        /// <summary>
        /// The collection of values received so far to which an instance of XM60Reading is added until a trigger is detected.
        /// </summary>
        private IList<XM60Reading> m_readings;

        /// <summary>
        /// The starting position at the beginning of the rewind sequence.
        /// </summary>
        private Point3D m_start;

        /// <summary>
        /// The expected direction of travel.
        /// </summary>
        private Vector3D m_direction;

        public XM60RewindTrigger(Point3D start, double threshold, Point3D home, Vector3D direction)
        {
            m_threshold = threshold;
            m_home = home;
            m_start = start;
            m_readings = new List<XM60Reading>();
            m_direction = direction;
        }

        public XM60Reading TriggeredValue { get; private set; }

        public IList<XM60Reading> Readings
        {
            get { return m_readings; }
        }

        /// <summary>
        /// Readings are added to Readings only once they are at least the threshold from start
        /// along the direction. The trigger fires when the reading is within the threshold of home
        /// along the same direction. Example: direction (1,0,0), start x=100, home x=0, threshold
        /// 2. A reading at x=99 is not stored. A reading at x=1.5 is stored and triggers.
        /// </summary>
        public bool IsTriggerDetected(XM60Reading value)
        {
            if (m_hasTriggered)
            {
                return true; // Once triggered, always return triggered.
            }

            if (value == null)
            {
                return false;
            }

            Point3D point = value.ToPoint3D();
            // Only the component along the direction counts. Any offset across it is ignored.
            Vector3D delta = point - m_home;

            // The direction is not normalised, so with a non-unit vector the distances scale by
            // its length compared with the threshold.
            double distance = Vector3D.DotProduct(point - m_start, m_direction);

            if (Math.Abs(distance) >= m_threshold)
            {
                // Add the reading once it has moved at least the threshold away from the start
                Readings.Add(value);
            }

            // This is checked separately from the storing step. A reading can trigger without
            // being stored if home lies within the threshold of start.
            if (Math.Abs(Vector3D.DotProduct(delta, m_direction)) < m_threshold)
            {
                m_hasTriggered = true;
                TriggeredValue = value;
            }

            return m_hasTriggered;
        }

        public bool IsTargetMissed(XM60Reading value)
        {
            // This trigger never reports a miss. Readings that move away from home simply never
            // trigger it.
            return false; // Never missed...
        }
    }
}
