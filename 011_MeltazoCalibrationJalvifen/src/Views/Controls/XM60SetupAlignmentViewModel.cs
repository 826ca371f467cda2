/*
 * Holds the alignment readings for the setup control and raises a change notification for each
 * property it sets. Setting either straightness measurement converts it to millimetres and maps it
 * to a screen offset bounded by BoundingRadius. The matching point property is updated, with its
 * own notification, before the value itself is announced.
 */
using System;
using Meltazo.Calibration.Jalvifen.Infrastructure;
using Meltazo.Calibration.UnitService.Interface;

namespace Meltazo.Calibration.Jalvifen.Views.Controls
{
    public class XM60SetupAlignmentViewModel : ViewModelBase
    {
        /// <summary>
        /// Largest offset in either direction; the mapped points stay within plus or minus this
        /// value.
        /// </summary>
        private const double BoundingRadius = 85.0;

        private double m_horizontalStraightnessErrorPoint;
        private double m_verticalStraightnessErrorPoint;
        private Measurement m_verticalStraightnessErrorValue;
        private Measurement m_horizontalStraightnessErrorValue;
        private double m_signalStrengthValue;
        private double m_intensity;
        private bool m_isReceiverStatusOk;
        private bool m_isRollSaturated;

        /// <summary>
        /// Derived offset that the control reads every frame to place the circle horizontally.
        /// </summary>
        public double HorizontalStraightnessErrorPoint
        {
            get
            {
                return m_horizontalStraightnessErrorPoint;
            }
            set
            {
                m_horizontalStraightnessErrorPoint = value;
                RaisePropertyChanged("HorizontalStraightnessErrorPoint");
            }
        }

        public double VerticalStraightnessErrorPoint
        {
            get
            {
                return m_verticalStraightnessErrorPoint;
            }
            set
            {
                m_verticalStraightnessErrorPoint = value;
                RaisePropertyChanged("VerticalStraightnessErrorPoint");
            }
        }

        public double IntensityValue
        {
            get
            {
                return m_intensity;
            }
            set
            {
                m_intensity = value;
                RaisePropertyChanged("IntensityValue");
            }
        }

        public bool IsReceiverStatusOk
        {
            get
            {
                return m_isReceiverStatusOk;
            }
            set
            {
                m_isReceiverStatusOk = value;
                RaisePropertyChanged("IsReceiverStatusOk");
            }
        }

        public Measurement VerticalStraightnessErrorValue
        {
            get
            {
                return m_verticalStraightnessErrorValue;
            }
            set
            {
                m_verticalStraightnessErrorValue = value;
                // Negated so that a positive vertical error moves the circle up, since screen Y
                // grows downward in WPF.
                VerticalStraightnessErrorPoint = -MapToErrorPoint(m_verticalStraightnessErrorValue.ToUnit("millimetres").Quantity);
                RaisePropertyChanged("VerticalStraightnessErrorValue");
            }
        }

        public Measurement HorizontalStraightnessErrorValue
        {
            get
            {
                return m_horizontalStraightnessErrorValue;
            }
            set
            {
                m_horizontalStraightnessErrorValue = value;
                // The point is updated and announced before this value's own notification is
                // raised.
                HorizontalStraightnessErrorPoint = MapToErrorPoint(m_horizontalStraightnessErrorValue.ToUnit("millimetres").Quantity);
                RaisePropertyChanged("HorizontalStraightnessErrorValue");
            }
        }

        /// <summary>
        /// Like the other setters here, it stores and notifies without comparing against the old
        /// value, so writing an equal value still raises PropertyChanged.
        /// </summary>
        public double SignalStrengthValue
        {
            get
            {
                return m_signalStrengthValue;
            }
            set
            {
                m_signalStrengthValue = value;
                RaisePropertyChanged("SignalStrengthValue");
            }
        }

        public bool IsRollSaturated
        {
            get
            {
                return m_isRollSaturated;
            }
            set
            {
                m_isRollSaturated = value;
                RaisePropertyChanged("IsRollSaturated");
            }
        }

        /// <summary>
        /// Doubles the millimetre error and squashes it with tanh, which is nearly linear near zero
        /// and flattens toward the edge: 0 gives 0, 0.5 gives 85 × tanh(1) ≈ 64.7, 1 gives 85 ×
        /// tanh(2) ≈ 81.9, and errors past about 2 mm land within 0.1 of 85. Negative errors mirror
        /// these values.
        /// </summary>
        private static double MapToErrorPoint(double value)
        {
            return BoundingRadius * Math.Tanh(value * 2);
        }
    }
}
