using System;
using System.Runtime.CompilerServices;
using System.Windows;
using System.Windows.Controls;

namespace Meltazo.Calibration.Jalvifen.Views.Controls
{
    /// <summary>
    /// Interaction logic for XM60PitchControl.xaml
    /// </summary>
    public partial class XM60PitchControl : UserControl, System.ComponentModel.INotifyPropertyChanged
    {
        /// <summary>
        /// Backing field set from the dependency property callback. It is not the dependency
        /// property's own storage.
        /// </summary>
        double m_receiverPitch;

        public XM60PitchControl()
        {
            InitializeComponent();
            // Binds the inner grid to this control, leaving the control's own DataContext free for
            // its parent's bindings.
            XM60PitchUserControlGrid.DataContext = this;
        }

        /// <summary>
        /// Setting this wrapper does not change ReceiverPitchProperty, so bindings to the
        /// dependency property do not see it. NaN and infinity are dropped, and the last finite
        /// value is kept.
        /// </summary>
        public double ReceiverPitch
        {
            get { return m_receiverPitch; }
            set { if (!Double.IsNaN(value) && !Double.IsInfinity(value)) { m_receiverPitch = value; } }
        }

        // Using a DependencyProperty as the backing store for Pitch.  This enables animation, styling, binding, etc...
        public static readonly DependencyProperty ReceiverPitchProperty =
            DependencyProperty.Register(nameof(ReceiverPitch), typeof(double), typeof(XM60PitchControl), new PropertyMetadata(0.00, OnReceiverPitchChanged));

        private static void OnReceiverPitchChanged(DependencyObject sender, DependencyPropertyChangedEventArgs e)
        {
            if (sender is XM60PitchControl control)
            {
                control.ReceiverPitch = (double)e.NewValue;
                // The dial and the image are given the same angle so they always turn together.
                control.PitchRotation.Angle = ConvertToDisplayAngle((double)e.NewValue);
                control.ImagePitchRotation.Angle = ConvertToDisplayAngle((double)e.NewValue);
            }
        }

        /// <summary>
        /// Mirrors IsOutsideToleranceProperty through the change callback, not through GetValue.
        /// </summary>
        public bool IsOutsideTolerance { get; set; }

        // Using a DependencyProperty as the backing store for IsOutsideTolerance.  This enables animation, styling, binding, etc...
        public static readonly DependencyProperty IsOutsideToleranceProperty =
            DependencyProperty.Register(nameof(IsOutsideTolerance), typeof(bool), typeof(XM60PitchControl), new PropertyMetadata(false, OnIsOutsideToleranceChanged));

        private static void OnIsOutsideToleranceChanged(DependencyObject sender, DependencyPropertyChangedEventArgs e)
        {
            if(sender is XM60PitchControl control)
            {
                control.IsOutsideTolerance = (bool)e.NewValue;
            }
        }

        /// <summary>
        /// Starts with an empty delegate so raising the event never hits a null handler.
        /// </summary>
        public event System.ComponentModel.PropertyChangedEventHandler PropertyChanged = delegate { };

        [System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Design", "CA1026:DefaultParametersShouldNotBeUsed")]
        [System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Design", "CA1030:UseEventsWhereAppropriate")]
        protected void RaisePropertyChanged([CallerMemberName]string method = "")
        {
            this.PropertyChanged(this, new System.ComponentModel.PropertyChangedEventArgs(method));
        }

        /// <summary>
        /// A perspective view function to convert and angle between + and - infinity 
        /// to a segment of a circle (i.e tanh).
        /// </summary>
        /// <param name="value">angle in radians, output from the TC62X</param>
        /// <returns>angle in degrees suitable for the image rotation transform</returns>
        static private double ConvertToDisplayAngle(double value)
        {
            // A maximum rotation of 30 degrees is desired based on the XM-60 settings
            return MaxVisiblePitch * System.Math.Tanh(value / 2.0);
        }

        private const double MaxVisiblePitch = 30.0;
    }
}
