using System;
using System.Text;
using System.Globalization;

namespace Meltazo.Calibration.XLLaserSystem.Laser
{
    /// <summary>
    /// The trigger record.
    /// </summary>
    public class XLTriggerRecord
    {
        /// <summary>
        /// Construct a new <see cref="XLTriggerRecord"/>.
        /// </summary>
        /// <param name="triggerKind">The trigger kind.</param>
        /// <param name="triggerTime">The trigger time.</param>
        /// <param name="triggerPoint">The point used by the trigger.</param>
        /// <param name="triggerNextPoint">The next point if interpolated.</param>
        public XLTriggerRecord(XLTriggerKind triggerKind, double triggerTime, double triggerPoint, double triggerNextPoint)
        {
            this.m_triggerKind = triggerKind;
            this.m_triggerTime = triggerTime;
            this.m_triggerPoint = triggerPoint;
            this.m_triggerNextPoint = triggerNextPoint;
        }

        /// <summary>
        /// Gets the interpolated value.
        /// </summary>
        public double InterpolatedValue
        {
            get
            {
                return GetInterpolatedValue(
                    this.m_triggerKind,
                    this.m_triggerTime,
                    this.m_triggerPoint,
                    this.m_triggerNextPoint);
            }
        }

        /// <summary>
        /// Gets the nearest neighbour value used for non-interpolated triggers.
        /// </summary>
        public double NearestNeighborValue
        {
            get
            {
                // handle no data state in synchronized acquisition for now
                if (Double.IsNaN(this.m_triggerNextPoint) || Double.IsNaN(this.m_triggerPoint))
                {
                    return (Double.NaN);
                }
                // handle this case since we do not have a valid time in this
                // case (this should never happen)
                if (this.TriggerKind == XLTriggerKind.Double)
                {
                    return (Double.NaN);
                }
                return (GetNearestNeighborValue(
                    this.m_triggerKind,
                    this.m_triggerTime,
                    this.m_triggerPoint,
                    this.m_triggerNextPoint)); 
            }
        }

        /// <summary>
        /// Get the trigger kind.
        /// </summary>
        public XLTriggerKind TriggerKind
        {
            get
            {
                return (m_triggerKind);
            }
        }

        /// <summary>
        /// Calculate the interpolated point.
        /// </summary>
        /// <param name="kind">The kind of the trigger.</param>
        /// <param name="time">The interpolation interval.</param>
        /// <param name="point">The current point.</param>
        /// <param name="nextPoint">The next point.</param>
        /// <returns>The calculated value.</returns>
        public static double GetInterpolatedValue(XLTriggerKind kind, double time, double point, double nextPoint)
        {
            if (Double.IsNaN(nextPoint) || Double.IsNaN(point))
            {
                // handle no data state in synchronized acquisition for now
                return (Double.NaN);
            }
            if (kind == XLTriggerKind.Double)
            {
                // in this case, no interpolation is possible because the index
                // positions do not correspond (sort of).
                return (Double.NaN);
            }

            // calculate the trigger position
            double value = point * (1 - time) + nextPoint * time;
            // This is linear interpolation where time is the fraction of the way from point to
            // nextPoint; for example, points 10 and 20 with time 0.25 give 12.5.
            return (value);
        }

        /// <summary>
        /// Calculate the interpolated nearest neighbour point.
        /// </summary>
        /// <param name="kind">The kind of the trigger.</param>
        /// <param name="time">The interpolation interval.</param>
        /// <param name="point">The current point.</param>
        /// <param name="nextPoint">The next point.</param>
        /// <returns>The calculated value.</returns>
        public static double GetNearestNeighborValue(XLTriggerKind kind, double time, double point, double nextPoint)
        {
            if (Double.IsNaN(nextPoint) || Double.IsNaN(point))
            {
                // handle no data state in synchronized acquisition for now
                return (Double.NaN);
            }
            if (kind == XLTriggerKind.Double)
            {
                // in this case, no interpolation is possible because the index
                // positions do not correspond (sort of). 
                return (Double.NaN);
            }

            // calculate the trigger position
            if (!(time > 0.5))
            {
                // Times up to and including 0.5 choose the current point. A NaN time also falls
                // here, because NaN > 0.5 is false.
                return (point);
            }
            return (nextPoint);
        }

        /// <inheritdoc/>
        public override string ToString()
        {
            System.Text.StringBuilder s = new System.Text.StringBuilder();
            s.Append(this.InterpolatedValue.ToString(CultureInfo.InvariantCulture));
            s.Append(System.Environment.NewLine);
            s.Append("Trigger kind: " + this.m_triggerKind.ToString());
            s.Append(System.Environment.NewLine);
            s.Append("Trigger time: " + this.m_triggerTime.ToString(CultureInfo.InvariantCulture));
            s.Append(System.Environment.NewLine);
            s.Append("Trigger points: " + this.m_triggerPoint.ToString(CultureInfo.InvariantCulture));
            s.Append(", " + this.m_triggerNextPoint.ToString(CultureInfo.InvariantCulture));
            return s.ToString();
        }

        XLTriggerKind m_triggerKind;
        double m_triggerTime;
        double m_triggerPoint;
        double m_triggerNextPoint;
    }
}
