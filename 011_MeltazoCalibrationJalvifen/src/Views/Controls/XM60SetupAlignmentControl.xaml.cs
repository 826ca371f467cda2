/*
 * Shows laser alignment readings for a setup step. Each reading arrives through a dependency
 * property whose change callback copies it into a private view model, and the view model turns the
 * straightness errors into screen offsets. On each rendering frame the control copies those
 * offsets into a translate transform on the redCircle element, so the circle follows the latest
 * straightness values. The frame handler is attached at construction, attached again on load and
 * removed on unload.
 */
using System;
using System.ComponentModel;
using System.Runtime.CompilerServices;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media;
using System.Diagnostics.CodeAnalysis;
using Meltazo.Calibration.UnitService.Interface;

namespace Meltazo.Calibration.Jalvifen.Views.Controls
{
    public partial class XM60SetupAlignmentControl : INotifyPropertyChanged
    {
        /// <summary>
        /// The NaN default is not sent to the view model, because the callback runs only when a
        /// value is set, so the view model keeps its own starting value until then.
        /// </summary>
        public static readonly DependencyProperty IntensityProperty = DependencyProperty.Register("Intensity", typeof(double), typeof(XM60SetupAlignmentControl), new PropertyMetadata(double.NaN, OnIntensityChanged));
        public static readonly DependencyProperty SignalStrengthProperty = DependencyProperty.Register("SignalStrength", typeof(double), typeof(XM60SetupAlignmentControl), new PropertyMetadata(0.0, OnSignalStrengthChanged));

        /// <summary>
        /// Roll, AbsolutePitch and AbsoluteYaw have no change callback, so this control does not
        /// pass their values to the view model.
        /// </summary>
        public static readonly DependencyProperty RollProperty = DependencyProperty.Register("Roll", typeof(Measurement), typeof(XM60SetupAlignmentControl));
        /// <summary>
        /// Both straightness properties default to Measurement.Null, and that default is not passed
        /// on, so the circle stays at offset zero until a first value arrives.
        /// </summary>
        public static readonly DependencyProperty HorizontalStraightnessProperty = DependencyProperty.Register("HorizontalStraightness", typeof(Measurement), typeof(XM60SetupAlignmentControl), new PropertyMetadata(Measurement.Null, OnHorizontalStraightnessChanged));
        public static readonly DependencyProperty VerticalStraightnessProperty = DependencyProperty.Register("VerticalStraightness", typeof(Measurement), typeof(XM60SetupAlignmentControl), new PropertyMetadata(Measurement.Null, OnVerticalStraightnessChanged));
        public static readonly DependencyProperty AlignedProperty = DependencyProperty.Register("Aligned", typeof(bool), typeof(XM60SetupAlignmentControl), new PropertyMetadata(false, OnAlignedChanged));
        public static readonly DependencyProperty IsReceiverStatusOkProperty = DependencyProperty.Register("IsReceiverStatusOk", typeof(bool), typeof(XM60SetupAlignmentControl), new PropertyMetadata(false, OnIsReceiverStatusOkChanged));
        public static readonly DependencyProperty IsRollSaturatedProperty = DependencyProperty.Register("IsRollSaturated", typeof(bool), typeof(XM60SetupAlignmentControl), new PropertyMetadata(false, OnIsRollSaturatedChanged));

        public static readonly DependencyProperty AbsolutePitchProperty = DependencyProperty.Register("AbsolutePitch", typeof(Measurement), typeof(XM60SetupAlignmentControl));
        public static readonly DependencyProperty AbsoluteYawProperty = DependencyProperty.Register("AbsoluteYaw", typeof(Measurement), typeof(XM60SetupAlignmentControl));

        /// <summary>
        /// One transform instance is kept for the control's lifetime, and each frame changes only
        /// its X and Y.
        /// </summary>
        private TranslateTransform m_ellipseTranslateTransform = new TranslateTransform();

        /// <summary>Raises property changed events.</summary>
        public event PropertyChangedEventHandler PropertyChanged = (a, b) => { };

        public Measurement Roll
        {
            get { return (Measurement)GetValue(RollProperty); }
            set { SetValue(RollProperty, value); }
        }

        public Measurement HorizontalStraightness
        {
            get { return (Measurement)GetValue(HorizontalStraightnessProperty); }
            set { SetValue(HorizontalStraightnessProperty, value); }
        }

        public Measurement VerticalStraightness
        {
            get { return (Measurement)GetValue(VerticalStraightnessProperty); }
            set { SetValue(VerticalStraightnessProperty, value); }
        }

        public Measurement AbsolutePitch
        {
            get { return (Measurement)GetValue(AbsolutePitchProperty); }
            set { SetValue(AbsolutePitchProperty, value); }
        }

        public Measurement AbsoluteYaw
        {
            get { return (Measurement)GetValue(AbsoluteYawProperty); }
            set { SetValue(AbsoluteYawProperty, value); }
        }

        public double SignalStrength
        {
            get { return (double)GetValue(SignalStrengthProperty); }
            set { SetValue(SignalStrengthProperty, value); }
        }

        public double Intensity
        {
            get { return (double)GetValue(IntensityProperty); }
            set { SetValue(IntensityProperty, value); }
        }

        public bool Aligned
        {
            get { return (bool)GetValue(AlignedProperty); }
            set { SetValue(AlignedProperty, value); }
        }

        public bool IsReceiverStatusOk
        {
            get { return (bool)GetValue(IsReceiverStatusOkProperty); }
            set { SetValue(IsReceiverStatusOkProperty, value); }
        }

        public bool IsRollSaturated
        {
            get { return (bool)GetValue(IsRollSaturatedProperty); }
            set { SetValue(IsRollSaturatedProperty, value); }
        }

        /// <summary>
        /// Created in the constructor and owned by this control; every change callback writes into
        /// it and RenderFrame reads from it.
        /// </summary>
        private XM60SetupAlignmentViewModel m_viewModel;

        private static void OnIntensityChanged(DependencyObject sender, DependencyPropertyChangedEventArgs e)
        {
            ((XM60SetupAlignmentControl)sender).m_viewModel.IntensityValue = (double)e.NewValue;
        }

        /// <summary>
        /// Setting this view-model property also recomputes HorizontalStraightnessErrorPoint, which
        /// the next frame picks up.
        /// </summary>
        private static void OnHorizontalStraightnessChanged(DependencyObject sender, DependencyPropertyChangedEventArgs e)
        {
            ((XM60SetupAlignmentControl)sender).m_viewModel.HorizontalStraightnessErrorValue = (Measurement)e.NewValue;
        }

        private static void OnVerticalStraightnessChanged(DependencyObject sender, DependencyPropertyChangedEventArgs e)
        {
            ((XM60SetupAlignmentControl)sender).m_viewModel.VerticalStraightnessErrorValue = (Measurement)e.NewValue;
        }

        private static void OnSignalStrengthChanged(DependencyObject sender, DependencyPropertyChangedEventArgs e)
        {
            ((XM60SetupAlignmentControl)sender).m_viewModel.SignalStrengthValue = (double)e.NewValue;
        }
        
        private static void OnIsReceiverStatusOkChanged(DependencyObject sender, DependencyPropertyChangedEventArgs e)
        {
            ((XM60SetupAlignmentControl)sender).m_viewModel.IsReceiverStatusOk = (bool)e.NewValue;
        }

        private static void OnIsRollSaturatedChanged(DependencyObject sender, DependencyPropertyChangedEventArgs e)
        {
            ((XM60SetupAlignmentControl)sender).m_viewModel.IsRollSaturated = (bool)e.NewValue;
        }

        /// <summary>
        /// Aligned is not passed to the view model; this callback only writes the value back onto
        /// the control with SetCurrentValue, which leaves any binding on Aligned in place.
        /// </summary>
        private static void OnAlignedChanged(DependencyObject sender, DependencyPropertyChangedEventArgs e)
        {
            ((XM60SetupAlignmentControl)sender).SetCurrentValue(AlignedProperty, (bool)e.NewValue);
        }

        public XM60SetupAlignmentControl()
        {
            this.InitializeComponent();
            this.m_viewModel = new XM60SetupAlignmentViewModel();
            // Attached here as well as on load, so the circle already updates before the control
            // is loaded.
            CompositionTarget.Rendering += new EventHandler(this.RenderFrame);
            this.Loaded += (s, args) =>
            {
                // Removing before adding keeps the handler from being attached twice, since the
                // constructor already attached it and Loaded can fire more than once.
                CompositionTarget.Rendering -= this.RenderFrame;
                CompositionTarget.Rendering += this.RenderFrame;
            };
            // Detaching stops the static Rendering event from calling into the control, and
            // keeping it alive, while it is out of the visual tree; a later Loaded attaches it
            // again.
            this.Unloaded += (s, args) => CompositionTarget.Rendering -= this.RenderFrame;
            // Placed after InitializeComponent because redCircle exists only once the XAML has
            // been loaded.
            redCircle.RenderTransform = this.m_ellipseTranslateTransform;
        }

        /// <summary>
        /// Runs once per rendered frame. The view-model points are already in screen units, so a
        /// horizontal error of 0.5 mm gives an X of about 64.7.
        /// </summary>
        protected void RenderFrame(object sender, EventArgs e)
        {
            m_ellipseTranslateTransform.X = m_viewModel.HorizontalStraightnessErrorPoint;
            m_ellipseTranslateTransform.Y = m_viewModel.VerticalStraightnessErrorPoint;
        }

        /// <summary>
        /// With no argument given, the calling member's name becomes the property name.
        /// </summary>
        private void RaisePropertyChanged([CallerMemberName] string method = "")
        {
            // The event starts with an empty handler, so it is not null here and needs no check.
            PropertyChanged(this, new PropertyChangedEventArgs(method));
        }
    }
}
