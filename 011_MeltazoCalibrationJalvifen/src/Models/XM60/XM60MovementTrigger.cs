/*
 * Fires once a reading has moved far enough from a home point. Readings whose straight-line
 * distance from home reaches the start threshold are collected. The first reading to reach the
 * stop threshold latches the trigger and is kept as the triggered value.
 */
using System.Collections.Generic;
using System.Windows.Media.Media3D;

namespace Meltazo.Calibration.Jalvifen.Models.XM60
{
    public class XM60MovementTrigger : IXM60Trigger
    {
        private double m_stopThreshold;
        private Point3D m_initialPosition;
        private bool m_hasTriggered;
        private double m_startThreshold;
        private List<XM60Reading> m_readings;

        public XM60MovementTrigger(double startThreshold, double stopThreshold, Point3D home)
        {
            m_startThreshold = startThreshold;
            m_stopThreshold = stopThreshold;
            m_initialPosition = home;
            m_readings = new List<XM60Reading>();
        }

        public XM60Reading TriggeredValue
        {
            get;
            private set;
        }

        public IList<XM60Reading> Readings
        {
            get { return m_readings; }
        }

        public bool IsTriggerDetected(XM60Reading value)
        {
            if (m_hasTriggered)
            {
                return true;
            }
            if (value == null)
            {
                return false;
            }
            // Both checks use this one distance, so a reading past both thresholds is collected
            // and also fires the trigger. Once latched, later readings return true and are not
            // collected.
            Vector3D vectorFromHome = value.ToPoint3D() - m_initialPosition;
            if (vectorFromHome.Length >= m_startThreshold)
            {
                m_readings.Add(value);
            }
            if (vectorFromHome.Length >= m_stopThreshold)
            {
                m_hasTriggered = true;
                TriggeredValue = value;
            }
            return m_hasTriggered;
        }
        /// <summary>
        /// This trigger never reports a missed target.
        /// </summary>
        public bool IsTargetMissed(XM60Reading value)
        {
            return false;
        }

    }
}
