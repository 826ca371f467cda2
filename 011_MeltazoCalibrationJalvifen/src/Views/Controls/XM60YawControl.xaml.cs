/*
 * Shows a receiver yaw by rotating two named rotations from the XAML, YawRotation and
 * ImageYawRotation. A change to the ReceiverYaw dependency property runs OnReceiverYawChanged.
 * That callback stores the value through the plain CLR property, which writes the raw angle, and
 * then replaces it with a squashed display angle. IsOutsideTolerance is likewise copied from its
 * dependency property into an ordinary auto-property.
 */
using System;
using System.Windows;
using System.Windows.Controls;
using System.Diagnostics.CodeAnalysis;

namespace Meltazo.Calibration.Jalvifen.Views.Controls
{
    /// <summary>
    /// Interaction logic for XM60YawControl.xaml
    /// </summary>
    public partial class XM60YawControl : UserControl
    {
        #region Properties
        public static readonly DependencyProperty ReceiverYawProperty = DependencyProperty.Register("ReceiverYaw", typeof(double), typeof(XM60YawControl), new PropertyMetadata(0.0, new PropertyChangedCallback(OnReceiverYawChanged)));
        public static readonly DependencyProperty IsOutsideToleranceProperty = DependencyProperty.Register("IsOutsideTolerance", typeof(bool), typeof(XM60YawControl), new PropertyMetadata(false, new PropertyChangedCallback(OnIsOutsideToleranceChanged)));

        #endregion Properties

        #region Fields
        /// <summary>
        /// Backing store for the CLR ReceiverYaw property, kept apart from the dependency
        /// property's own value.
        /// </summary>
        private double m_receiverYaw;
        #endregion Fields

        #region Constructor
        public XM60YawControl()
        {
            InitializeComponent();
            // Makes bindings inside the grid resolve against this control's properties.
            XM60YawUserControlGrid.DataContext = this;
        }
        #endregion Constructor

        public double ReceiverYaw
        {
            get { return m_receiverYaw; }
            // Setting this directly, rather than through the dependency property, leaves the
            // unconverted yaw on both rotations.
            set
            {
                // NaN and infinite values are ignored, keeping the last finite yaw and angles.
                if (!(Double.IsNaN(value) || Double.IsInfinity(value)))
                {
                    m_receiverYaw = value;
                    YawRotation.Angle = value;
                    ImageYawRotation.Angle = value;
                }
            }
        }

        private static void OnReceiverYawChanged(DependencyObject sender, DependencyPropertyChangedEventArgs e)
        {
            var yawControl = sender as XM60YawControl;
            if (yawControl == null)
                return;

            yawControl.ReceiverYaw = (double)e.NewValue;
            // Infinity passes this check and shows as ±30 through ConvertToDisplayAngle.
            if (Double.IsNaN((double)e.NewValue))
                return;
            yawControl.YawRotation.Angle = ConvertToDisplayAngle((double)e.NewValue);
            yawControl.ImageYawRotation.Angle = ConvertToDisplayAngle((double)e.NewValue);
        }

        public bool IsOutsideTolerance { get; set; }

        private static void OnIsOutsideToleranceChanged(DependencyObject sender, DependencyPropertyChangedEventArgs e)
        {
            var yawControl = sender as XM60YawControl;
            if (yawControl == null)
                return;

            yawControl.IsOutsideTolerance = (bool)e.NewValue;
        }

        /// <summary>
        /// Convert the receiver yaw to a limited rotation angle for display.
        /// </summary>
        /// <param name="value">The receiver yaw</param>
        /// <returns>the display rotation angle</returns>
        private static double ConvertToDisplayAngle(double value)
        {
            // Smoothly limits the result to between -30 and 30, for example yaw 2 gives 30 *
            // tanh(1), about 22.8, and yaw 0 gives 0.
            return 30.0 * Math.Tanh(value / 2.0);
        }
    }
}
