/*
 * Draws a curved tolerance gauge on a 24-degree arc. Each of the five dependency properties has a
 * change callback that copies the new value into a plain property of the same name and recomputes
 * what depends on it. A range change rebuilds the scale, then the tolerance band and the pointer.
 * A tolerance change redraws the band and the thresholds, and an Input change moves only the
 * pointer. Results are published through notifying read-only properties, and the band is written
 * straight into TargetRange.Data as parsed path markup.
 */
using System;
using System.ComponentModel;
using System.Diagnostics.CodeAnalysis;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media;
using System.Globalization;
using System.Runtime.CompilerServices;

namespace Meltazo.Calibration.Jalvifen.Views.Controls
{
    public partial class CurvedToleranceGauge : UserControl, INotifyPropertyChanged
    {
        /// <summary>
        /// All five registrations default to 0.0 and name a static callback, which WPF calls only
        /// when the effective value changes, so setting a property to its current value recomputes
        /// nothing.
        /// </summary>
        public static readonly DependencyProperty MinRangeProperty =
            DependencyProperty.Register("MinRange", typeof(double), typeof(CurvedToleranceGauge),
                new PropertyMetadata(0.0, OnMinRangeChanged));

        public static readonly DependencyProperty MaxRangeProperty =
            DependencyProperty.Register("MaxRange", typeof(double), typeof(CurvedToleranceGauge),
                new PropertyMetadata(0.0, OnMaxRangeChanged));

        public static readonly DependencyProperty MinToleranceProperty =
            DependencyProperty.Register("MinTolerance", typeof(double), typeof(CurvedToleranceGauge),
                new PropertyMetadata(0.0, OnMinToleranceChanged));

        public static readonly DependencyProperty MaxToleranceProperty =
            DependencyProperty.Register("MaxTolerance", typeof(double), typeof(CurvedToleranceGauge),
                new PropertyMetadata(0.0, OnMaxToleranceChanged));

        public static readonly DependencyProperty InputProperty =
            DependencyProperty.Register("Input", typeof(double), typeof(CurvedToleranceGauge),
                new PropertyMetadata(0.0, OnValueChanged));

        /// <summary>
        /// Full sweep in degrees; the pointer angle is clamped to ±12 around the vertical, where 0
        /// is the range midpoint.
        /// </summary>
        private const double ArcAngle = 24;
        private double m_measurePointAngle;
        private double m_toleranceMidpointAngle;
        private double m_minLowThreshold;
        private double m_maxLowThreshold;

        /// <summary>
        /// Circle centre in drawing coordinates; with the 577 outer radius the top of the arc lies
        /// at y = 600 - 577 = 23, and the 537 inner radius makes the band 40 units thick.
        /// </summary>
        private const double CircleOriginX = 150;

        private const double CircleOriginY = 600;

        private const double OuterCircleRadius = 577;

        private const double InnerCircleRadius = 537;

        /// <summary>
        /// Plain auto-properties, not wrappers of the dependency properties: the callbacks copy
        /// values in, and setting these from code changes nothing on screen until a later callback
        /// recomputes.
        /// </summary>
        public double MinRange { get; set; }
        public double MaxRange { get; set; }
        public double MinTolerance { get; set; }
        public double MaxTolerance { get; set; }

        public double Input { get; set; }

        /// <summary>
        /// Each private setter here raises PropertyChanged on every assignment, even when the value
        /// is unchanged.
        /// </summary>
        public double MeasuredPointAngle
        {
            get { return m_measurePointAngle; }
            private set
            {
                m_measurePointAngle = value;
                RaisePropertyChanged();
            }
        }

        public double ToleranceMidpointAngle
        {
            get { return m_toleranceMidpointAngle; }
            private set
            {
                m_toleranceMidpointAngle = value;
                RaisePropertyChanged();
            }
        }

        public double MinLowThreshold
        {
            get { return m_minLowThreshold; }
            private set
            {
                m_minLowThreshold = value;
                RaisePropertyChanged();
            }
        }

        public double MaxLowThreshold
        {
            get { return m_maxLowThreshold; }
            private set
            {
                m_maxLowThreshold = value;
                RaisePropertyChanged();
            }
        }

        /// <summary>
        /// Derived by UpdateRange; until a range callback has run AnglePerUnit is 0, so every
        /// computed angle is 0.
        /// </summary>
        private double TotalRange { get; set; }
        private double AnglePerUnit { get; set; }
        private double Midpoint { get; set; }

        public CurvedToleranceGauge()
        {
            InitializeComponent();
        }

        /// <summary>
        /// The five callbacks share one shape: ignore senders that are not this control, mirror the
        /// new value into the CLR property, then recompute only what depends on it.
        /// </summary>
        private static void OnMinRangeChanged(DependencyObject sender, DependencyPropertyChangedEventArgs e)
        {
            CurvedToleranceGauge curvedToleranceGauge = sender as CurvedToleranceGauge;

            if (curvedToleranceGauge != null)
            {
                curvedToleranceGauge.MinRange = (double)e.NewValue;
                curvedToleranceGauge.UpdateRange();
            }
        }

        private static void OnMaxRangeChanged(DependencyObject sender, DependencyPropertyChangedEventArgs e)
        {
            CurvedToleranceGauge curvedToleranceGauge = sender as CurvedToleranceGauge;

            if (curvedToleranceGauge != null)
            {
                curvedToleranceGauge.MaxRange = (double)e.NewValue;
                curvedToleranceGauge.UpdateRange();
            }
        }

        private static void OnMinToleranceChanged(DependencyObject sender, DependencyPropertyChangedEventArgs e)
        {
            CurvedToleranceGauge curvedToleranceGauge = sender as CurvedToleranceGauge;

            if (curvedToleranceGauge != null)
            {
                curvedToleranceGauge.MinTolerance = (double)e.NewValue;
                curvedToleranceGauge.UpdateTolerances();
            }
        }

        private static void OnMaxToleranceChanged(DependencyObject sender, DependencyPropertyChangedEventArgs e)
        {
            CurvedToleranceGauge curvedToleranceGauge = sender as CurvedToleranceGauge;

            if (curvedToleranceGauge != null)
            {
                curvedToleranceGauge.MaxTolerance = (double)e.NewValue;
                curvedToleranceGauge.UpdateTolerances();
            }
        }

        private static void OnValueChanged(DependencyObject sender, DependencyPropertyChangedEventArgs e)
        {
            var curvedToleranceGauge = sender as CurvedToleranceGauge;

            if (curvedToleranceGauge != null)
            {
                curvedToleranceGauge.Input = (double)e.NewValue;
                curvedToleranceGauge.CalculateMeasuredPointAngle();
            }
        }

        /// <summary>
        /// Maps Input onto the arc relative to Midpoint and clamps to the arc ends. With range
        /// 0..10, AnglePerUnit is 2.4 and Midpoint 5, so Input 7 gives 2.4*7 - 2.4*5 = 4.8 degrees,
        /// and Input 20 gives 36, clamped to 12. A NaN angle fails both tests and is assigned as
        /// is.
        /// </summary>
        private void CalculateMeasuredPointAngle()
        {
            var angle = (AnglePerUnit * Input) - (AnglePerUnit * Midpoint);

            if (angle > (ArcAngle / 2))
            {
                MeasuredPointAngle = ArcAngle / 2;
            }
            else if (angle < ((ArcAngle / 2) * -1))
            {
                MeasuredPointAngle = (ArcAngle / 2) * -1;
            }
            else
            {
                MeasuredPointAngle = angle;
            }
        }

        private void UpdateRange()
        {
            TotalRange = MaxRange - MinRange;
            // If MaxRange equals MinRange the double division yields infinity instead of throwing;
            // if MaxRange is below MinRange the factor is negative and the scale is mirrored.
            AnglePerUnit = ArcAngle / TotalRange;
            Midpoint = (MaxRange + MinRange) / 2;

            // Both the band and the pointer read AnglePerUnit and Midpoint, so they are rebuilt
            // only after all three assignments above.
            UpdateTolerances();
            CalculateMeasuredPointAngle();
        }

        private void UpdateTolerances()
        {
            // With range 0..10 and tolerances 6 and 8 these are 2.4 and 7.2 degrees, giving a
            // ToleranceMidpointAngle of 4.8, taken before the conversion to radians.
            double minToleranceAngle = (AnglePerUnit * MinTolerance) - (AnglePerUnit * Midpoint);
            double maxToleranceAngle = (AnglePerUnit * MaxTolerance) - (AnglePerUnit * Midpoint);

            ToleranceMidpointAngle = (maxToleranceAngle + minToleranceAngle) / 2;

            minToleranceAngle *= Math.PI / 180;
            maxToleranceAngle *= Math.PI / 180;

            // Angle 0 points straight up from the centre, so x adds the sine and y subtracts the
            // cosine (screen y grows downward); a positive angle moves clockwise to the right.
            double minOuterX = CircleOriginX + (OuterCircleRadius * Math.Sin(minToleranceAngle));
            double maxOuterX = CircleOriginX + (OuterCircleRadius * Math.Sin(maxToleranceAngle));

            double minInnerX = CircleOriginX + (InnerCircleRadius * Math.Sin(minToleranceAngle));
            double maxInnerX = CircleOriginX + (InnerCircleRadius * Math.Sin(maxToleranceAngle));

            double minOuterY = CircleOriginY - (OuterCircleRadius * Math.Cos(minToleranceAngle));
            double maxOuterY = CircleOriginY - (OuterCircleRadius * Math.Cos(maxToleranceAngle));

            double minInnerY = CircleOriginY - (InnerCircleRadius * Math.Cos(minToleranceAngle));
            double maxInnerY = CircleOriginY - (InnerCircleRadius * Math.Cos(maxToleranceAngle));

            // Starts at the outer min point, arcs clockwise (sweep flag 1) along the outer radius,
            // draws a line inward, then arcs back anticlockwise (sweep flag 0) along the inner
            // radius; InvariantCulture keeps the '.' separator that path markup needs.
            string toleranceGeometry =
                string.Format(CultureInfo.InvariantCulture,
                    "M{0},{1} A{8},{8} 0 0 1 {2},{3} L{4},{5} A{9},{9} 0 0 0 {6},{7}",
                    minOuterX, minOuterY,
                    maxOuterX, maxOuterY,
                    maxInnerX, maxInnerY,
                    minInnerX, minInnerY,
                    OuterCircleRadius, InnerCircleRadius);

            TargetRange.Data = Geometry.Parse(toleranceGeometry);

            // Halfway between each tolerance limit and the range end beyond it: MinRange 0 with
            // MinTolerance 6 gives 3, and MaxTolerance 8 with MaxRange 10 gives 9.
            MinLowThreshold = MinTolerance + ((MinRange - MinTolerance) * 0.5);
            MaxLowThreshold = MaxTolerance + ((MaxRange - MaxTolerance) * 0.5);
        }

        public event PropertyChangedEventHandler PropertyChanged;

        /// <summary>
        /// CallerMemberName supplies the calling property's name, so each private setter raises
        /// PropertyChanged for itself; with no subscribers nothing is raised.
        /// </summary>
        [SuppressMessage("Microsoft.Design", "CA1026:DefaultParametersShouldNotBeUsed")]
        [SuppressMessage("Microsoft.Design", "CA1030:UseEventsWhereAppropriate")]
        protected void RaisePropertyChanged([CallerMemberName] string method = "")
        {
            if (PropertyChanged != null)
            {
                PropertyChanged(this, new PropertyChangedEventArgs(method));
            }
        }
    }
}
