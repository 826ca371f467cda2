/*
 * Waits for a frame whose TriggerKind is not None, keeps a LaserFrame built from it, and on the
 * following frame interpolates between the two readings by the kept frame's TriggerTime; from then
 * on every call returns true.
 */
using System.Diagnostics.CodeAnalysis;
using Meltazo.Calibration.Devices.XL;

namespace Meltazo.Calibration.Jalvifen.Models.XL
{
	public class TPinTrigger : ITrigger
	{
		
		private bool m_triggered;
		private LaserFrame m_triggeredFrame;
		private LaserFrame m_postTriggeredFrame;

        public double TriggeredValue { get; private set;  }

		[SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods", MessageId = "0")]
		public bool IsTriggerDetected(LaserFrame frame)
		{
			Guard.ArgumentNotNull( frame, nameof(frame) );
			if ( m_triggered )
			{
				return true;
			}
			
			if ( m_triggeredFrame != null )
			{
				m_postTriggeredFrame = frame;
				TriggeredValue = CalculateInterpolatedValue(m_triggeredFrame.LatestReading, m_postTriggeredFrame.LatestReading, m_triggeredFrame.TriggerTime);
				m_triggered = true;
				return true;
			}

			if ( frame.TriggerKind != XLTriggerKind.None )
			{
				m_triggeredFrame = new LaserFrame(frame);
			}
			return false;
		}

		private static double CalculateInterpolatedValue(double previous, double current, double time)
		{
			// Linear blend: previous 10, current 12, time 0.25 gives 10 * 0.75 + 12 * 0.25 = 10.5.
			return previous * (1 - time) + current * time;
		}

		[SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods", MessageId = "0")]
		public bool IsTargetMissed(LaserFrame frame)
		{
			Guard.ArgumentNotNull( frame, nameof(frame) );
			// A Double trigger kind on any frame counts as a missed target.
			return frame.TriggerKind == XLTriggerKind.Double;
		}
	}
}
