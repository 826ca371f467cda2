using Meltazo.Calibration.Devices.XM;
using System;
using System.Diagnostics.CodeAnalysis;
using System.Windows.Media.Media3D;

namespace Meltazo.Calibration.Jalvifen.Models.XM60
{
    /// <summary>
    /// Triggers when the target is detected in the presence of the test vector.
    /// </summary>
    public class XM60Trigger : IXM60Trigger
    {
        /// <summary>
        /// Triggers when the target is detected in the presence of the test vector.
        /// </summary>
        /// <param name="target">
        /// When using the XM-60 in linear tune and axial measurement mode,
        /// this would be the rough X distance (in metres) of
        /// the retro-reflector from the XM-60.
        /// </param>
        /// <param name="samplingRate">The XM-60 reading rate.</param>
        /// <param name="testVector">
        /// The direction to be used for calculations instead of the XM-60-
        /// reported distance.  This is required when the XM is not mounted parallel
        /// with the axis of the retro (axial tuning).
        /// </param>
        /// <param name="settings">
        /// The parameters controlling XM60 measurement triggering.
        /// </param>
        /// <param name="progress">Used to indicate how far along the trigger process is.</param>
        [SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods", MessageId = "3")]
        public XM60Trigger(double target, double samplingRate, Vector3D testVector, TriggerSettings settings, IProgress<double> progress)
        {
            Guard.ArgumentNotNull(settings, "settings");

            m_target = target;
            m_testVector = testVector;
            m_settings = settings;

            // Dwell is given in seconds and turned into a sample count, rounding up. Example: 0.5
            // s at 109 Hz gives ceil(54.5) = 55 readings.
            var dwell = Math.Ceiling(settings.TriggerDwell * samplingRate);
            // Checked before the int cast, which would otherwise overflow.
            if (dwell > int.MaxValue)
            {
                throw new ArgumentOutOfRangeException("settings", "Dwell too big for sampling rate");
            }

            m_stability =
                new XM60StabilityBuffer(m_settings.TriggerStability, (int)dwell, progress);
        }

        public XM60Reading TriggeredValue { get; private set; }

        [SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods", MessageId = "0")]
        public bool IsTriggerDetected(XM60Reading value)
        {
            Guard.ArgumentNotNull(value, "value");

            // Latches. Once triggered, every later reading is reported as detected and
            // TriggeredValue stays fixed.
            if (m_triggered)
            {
                return true;
            }

            var devaition = CalculateDeviation(value);

            // Leaving the trigger window throws away the stability run, so the dwell must be met
            // entirely inside the window.
            if (Math.Abs(devaition) > m_settings.TriggerWidth)
            {
                m_stability.Reset();
                return false;
            }
            else
            {
                // Missed-target checks start only after the reading has once come within
                // TriggerWidth. Readings taken before the approach can never count as a miss.
                m_missedTriggerDetectionEnabled = true;
            }

            // The deviation, not the raw reading, is buffered, so stability is judged along the
            // test vector.
            if (m_stability.CheckStability(devaition))
            {
                TriggeredValue = value;
                m_triggered = true;
                return true;
            }
            else
            {
                return false;
            }
        }

        [SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods", MessageId = "0")]
        public bool IsTargetMissed(XM60Reading value)
        {
            Guard.ArgumentNotNull(value, "value");

            // A TriggerLimit of zero switches missed-target detection off.
            if (m_settings.TriggerLimit == 0.0)
            {
                return false;
            }

            if (!m_missedTriggerDetectionEnabled)
            {
                return false;
            }

            if (Math.Abs(CalculateDeviation(value)) >= m_settings.TriggerLimit)
            {
                return true;
            }
            else
            {
                return false;
            }
        }

        private double CalculateDeviation(XM60Reading value)
        {
            // Projects the reading onto the test vector and subtracts the target. This is a true
            // distance only if the test vector has unit length.
            return Vector3D.DotProduct(value.ToVector3D(), m_testVector) - m_target;
        }

        [SuppressMessage("Microsoft.Security", "CA2104:DoNotDeclareReadOnlyMutableReferenceTypes")]
        public static readonly IXM60Trigger Null = new NullTrigger();

        private readonly double m_target;
        private readonly Vector3D m_testVector;
        private readonly TriggerSettings m_settings;
        private XM60StabilityBuffer m_stability;
        private bool m_triggered;
        private bool m_missedTriggerDetectionEnabled;

        private class NullTrigger : IXM60Trigger
        {
            public XM60Reading TriggeredValue
            {
                get { throw new InvalidOperationException(); }
            }

            public bool IsTriggerDetected(XM60Reading value)
            {
                return false;
            }

            public bool IsTargetMissed(XM60Reading value)
            {
                return false;
            }
        }
    }
}
