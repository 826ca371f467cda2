/*
 * Draws a gauge whose horizon moves with a pitch measurement. Setting AbsolutePitch runs the
 * static change callback, which passes the new value to OnUpdatePitch. OnUpdatePitch turns the
 * pitch into a vertical offset and moves the ends of the sky and ground arcs to match. The
 * constructor caches the first figure and arc segment of each path, so the XAML paths must already
 * hold a PathGeometry whose first segment is an ArcSegment.
 */
using System;
using System.ComponentModel;
using System.Linq;
using System.Runtime.CompilerServices;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media;
using Meltazo.Calibration.UnitService.Interface;

namespace Meltazo.Calibration.Jalvifen.Views.Controls
{
	/// <summary>
	/// Interaction logic for PlaneGaugeControl.xaml
	/// </summary>
	public partial class PlaneGaugeControl : UserControl, INotifyPropertyChanged 
	{
		/// <summary>
		/// Defaults to Measurement.Null; each change runs OnAbsolutePitchedUpdated.
		/// </summary>
		public static readonly DependencyProperty AbsolutePitchProperty =
			DependencyProperty.Register("AbsolutePitch", typeof(Measurement), typeof(PlaneGaugeControl), new PropertyMetadata(Measurement.Null, OnAbsolutePitchedUpdated));

		/// <summary>
		/// Centre of the drawing, in drawing units.
		/// </summary>
		private double m_centre = 50;
		/// <summary>
		/// Radius of the circle the arcs lie on.
		/// </summary>
		private double m_radius = 30;

		private PathFigure m_skyPathFigure;
		private PathFigure m_groundPathFigure;
		private ArcSegment m_skyArc;
		private ArcSegment m_groundArc;

		public PlaneGaugeControl()
		{
		    InitializeComponent();
			m_skyPathFigure = (sky.Data as PathGeometry).Figures.First();
			m_skyArc = m_skyPathFigure.Segments.First() as ArcSegment;
            m_groundPathFigure = (ground.Data as PathGeometry).Figures.First();
		    m_groundArc = m_groundPathFigure.Segments.First() as ArcSegment;
		}


		public Measurement AbsolutePitch
		{
			get => (Measurement)GetValue(AbsolutePitchProperty);
			set => SetValue(AbsolutePitchProperty, value);
		}


		private static void OnAbsolutePitchedUpdated(DependencyObject sender,  DependencyPropertyChangedEventArgs e)
		{
			PlaneGaugeControl vm = (PlaneGaugeControl)sender;
            vm.OnUpdatePitch((Measurement)e.NewValue);
		}

		private void OnUpdatePitch(Measurement measurement)
		{
			// The pitch is converted to "targetDegrees" and scaled by 30, so a value of 0.5 gives
			// diff = 15 units.
			double diff = measurement.ToUnit("targetDegrees").Quantity * 30;

		    // With diff = 15, theta = asin(15/30) = 30°, and width = 30·cos 30° ≈ 25.98, the
		    // half-width of the chord at that offset.
		    double theta = Math.Asin(diff / m_radius);
            double width = m_radius * Math.Cos(theta);

		    var height1 = -diff;

            // If |diff| is larger than the radius, Asin returns NaN and so does width, so the arcs
            // keep their last shape.
            if (!double.IsNaN(width))
		    {
                // In WPF, y grows downward, so a positive height1 puts the chord below the centre;
                // the sky then gets the large arc and the ground the small one.
                if (height1 > 0)
                {
                    m_skyArc.IsLargeArc = true;
                    m_groundArc.IsLargeArc = false;
                }
                else
                {
                    m_skyArc.IsLargeArc = false;
                    m_groundArc.IsLargeArc = true;
                }

                // The sky chord sits 0.3 units lower than the ground chord.
                m_skyPathFigure.StartPoint = new Point(m_centre - width, m_centre + height1 + 0.3);
                m_skyArc.Point = new Point(m_centre + width, m_centre + height1 + 0.3);

                m_groundPathFigure.StartPoint = new Point(m_centre - width, m_centre + height1);
                m_groundArc.Point = new Point(m_centre + width, m_centre + height1);
            }
        }


		private void RaisePropertyChanged([CallerMemberName] string method = "")
		{
			PropertyChanged(this, new PropertyChangedEventArgs(method));
		}

		/// <summary>
		/// The empty delegate lets RaisePropertyChanged call the event without a null check.
		/// </summary>
		public event PropertyChangedEventHandler PropertyChanged = delegate { };
	}
}
