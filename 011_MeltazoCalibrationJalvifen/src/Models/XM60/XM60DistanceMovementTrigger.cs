/*
 * Signals a trigger once a reading has moved far enough along a given direction. Each reading is
 * projected onto the test vector and offset by the initial position, and the absolute result is
 * compared with the threshold. The first reading that reaches it is kept, and every later call
 * returns true.
 */
namespace Meltazo.Calibration.Jalvifen.Models.XM60
{
    using System;
    using System.Windows.Media.Media3D;

    public class XM60DistanceMovementTrigger : IXM60Trigger
    {
        private double m_threshold;
        private double m_initialPosition;
        private Vector3D m_testVector;
        private bool m_hasTriggered = false;

        public XM60DistanceMovementTrigger(double threshold, double initialPosition, Vector3D testVector)
        {
            if (threshold < 0)
            {
                throw new ArgumentOutOfRangeException("threshold", "threshold must be positive");
            }
            m_threshold = threshold;
            m_initialPosition = initialPosition;
            m_testVector = testVector;
        }

        public XM60Reading TriggeredValue { get; private set; }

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

            // With test vector (1, 0, 0), initial position 100 and threshold 0.5, a reading whose
            // vector is (99.4, 0, 0) gives -0.6, which triggers.
            var distanceMoved = Vector3D.DotProduct(value.ToVector3D(), m_testVector) - m_initialPosition;
            m_hasTriggered = Math.Abs(distanceMoved) >= m_threshold;
            if (m_hasTriggered)
            {
                TriggeredValue = value;
            }

            return m_hasTriggered;
        }

        public bool IsTargetMissed(XM60Reading value)
        {
            return false;
        }
    }
}
