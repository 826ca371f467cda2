/*
 * Projects each reading onto a test vector and passes that scalar to an XL overrun trigger. The XL
 * trigger is built from the target, the overrun and the approach direction, and its answer is
 * returned as is.
 */
using System.Diagnostics.CodeAnalysis;
using System.Windows.Media.Media3D;

namespace Meltazo.Calibration.Jalvifen.Models.XM60
{
    public class XM60OverrunDetectionTrigger : IXM60Trigger
    {
        private Vector3D m_testVector;
        private XL.OverrunDetectionTrigger m_baseTrigger;

        public XM60OverrunDetectionTrigger(double target, double overrun, ApproachDirectionKind direction, Vector3D testVector)
        {
            m_testVector = testVector;
            m_baseTrigger = new Meltazo.Calibration.Jalvifen.Models.XL.OverrunDetectionTrigger(target, overrun, direction);
        }

        /// <summary>
        /// Each get returns a new empty reading, not the reading that fired.
        /// </summary>
        public XM60Reading TriggeredValue
        {
            get { return new XM60Reading(); }
        }

        [SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods", MessageId = "0")]
        public bool IsTriggerDetected(XM60Reading value)
        {
            Guard.ArgumentNotNull(value, "value");

            // This dot product is the distance along the test vector only when the vector has unit
            // length.
            double distance = Vector3D.DotProduct(value.ToVector3D(), m_testVector);
            return m_baseTrigger.IsTriggerDetected(distance);
        }

        public bool IsTargetMissed(XM60Reading value)
        {
            return false;
        }
    }
}
