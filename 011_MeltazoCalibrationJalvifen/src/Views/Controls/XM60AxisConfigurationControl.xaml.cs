/*
 * Shows a 3D scene of three axes (X, Y, Z), each drawn as a launch model and a receiver model,
 * where the user can lock axes and toggle a per-axis invert flag. Setting IsXLocked, IsYLocked or
 * IsZLocked fires a change callback that fades that axis's two models to a low alpha and disables
 * its invert control. Clearing the lock restores full opacity. An invert flag flips when the user
 * clicks an unlocked axis's model in the viewport, or clicks a button whose Tag names the axis.
 * Other handlers append animated 90-degree rotations to the scene's Transform3DGroup, and a clear
 * handler empties that group.
 */
using System;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using System.Windows.Media;
using System.Windows.Media.Animation;
using System.Windows.Media.Media3D;

namespace Meltazo.Calibration.Jalvifen.Views.Controls
{
    /// <summary>
    /// Interaction logic for XM60AxisConfigurationControl.xaml
    /// </summary>
    public partial class XM60AxisConfigurationControl : UserControl
    {
        /// <summary>
        /// This is the alpha for a locked axis's models, out of 255, so about 24% opaque. It can be
        /// passed to ModifyAlpha's byte parameter only because it is a constant within byte range.
        /// </summary>
        private const int AlphaValue = 60;

        public XM60AxisConfigurationControl()
        {
            InitializeComponent();
        }

        public Matrix3D OrientationRecord
        {
            get { return (Matrix3D)this.GetValue(OrientationRecordProperty); }
            set { this.SetValue(OrientationRecordProperty, value); }
        }

        // Using a DependencyProperty as the backing store for OrientationRecord.  This enables animation, styling, binding, etc...
        public static readonly DependencyProperty OrientationRecordProperty =
            DependencyProperty.Register(nameof(OrientationRecord), typeof(Matrix3D), typeof(XM60AxisConfigurationControl), new PropertyMetadata(default(Matrix3D)));

        public ICommand RotateUnlockedAxes
        {
            get { return (ICommand)this.GetValue(RotateUnlockedAxesProperty); }
            set { this.SetValue(RotateUnlockedAxesProperty, value); }
        }

        // Using a DependencyProperty as the backing store for RotateUnlockedAxes.  This enables animation, styling, binding, etc...
        public static readonly DependencyProperty RotateUnlockedAxesProperty =
            DependencyProperty.Register(nameof(RotateUnlockedAxes), typeof(ICommand), typeof(XM60AxisConfigurationControl), new UIPropertyMetadata(null));

        public bool IsXLocked
        {
            get { return (bool)this.GetValue(IsXLockedProperty); }
            set { this.SetValue(IsXLockedProperty, value); }
        }

        // Using a DependencyProperty as the backing store for IsXLocked.  This enables animation, styling, binding, etc...
        public static readonly DependencyProperty IsXLockedProperty =
            DependencyProperty.Register(nameof(IsXLocked), typeof(bool), typeof(XM60AxisConfigurationControl), new PropertyMetadata(false, ModifyXLock));

        public bool IsYLocked
        {
            get { return (bool)this.GetValue(IsYLockedProperty); }
            set { this.SetValue(IsYLockedProperty, value); }
        }

        // Using a DependencyProperty as the backing store for IsYLocked.  This enables animation, styling, binding, etc...
        public static readonly DependencyProperty IsYLockedProperty =
            DependencyProperty.Register(nameof(IsYLocked), typeof(bool), typeof(XM60AxisConfigurationControl), new PropertyMetadata(false, ModifyYLock));

        public bool IsZLocked
        {
            get { return (bool)this.GetValue(IsZLockedProperty); }
            set { this.SetValue(IsZLockedProperty, value); }
        }

        // Using a DependencyProperty as the backing store for IsZLocked.  This enables animation, styling, binding, etc...
        public static readonly DependencyProperty IsZLockedProperty =
            DependencyProperty.Register(nameof(IsZLocked), typeof(bool), typeof(XM60AxisConfigurationControl), new PropertyMetadata(false, ModifyZLock));

        /// <summary>
        /// The invert flags have no change callback, so toggling them alters nothing drawn by this
        /// class. Each defaults to false.
        /// </summary>
        protected static readonly DependencyProperty InvertXAxisProperty =
            DependencyProperty.Register(nameof(InvertXAxis), typeof(bool), typeof(XM60AxisConfigurationControl), new PropertyMetadata(false));

        protected static readonly DependencyProperty InvertYAxisProperty =
            DependencyProperty.Register(nameof(InvertYAxis), typeof(bool), typeof(XM60AxisConfigurationControl), new PropertyMetadata(false));

        protected static readonly DependencyProperty InvertZAxisProperty =
            DependencyProperty.Register(nameof(InvertZAxis), typeof(bool), typeof(XM60AxisConfigurationControl), new PropertyMetadata(false));

        public bool InvertXAxis
        {
            get { return (bool)this.GetValue(InvertXAxisProperty); }
            set { this.SetValue(InvertXAxisProperty, value); }
        }

        public bool InvertYAxis
        {
            get { return (bool)this.GetValue(InvertYAxisProperty); }
            set { this.SetValue(InvertYAxisProperty, value); }
        }

        public bool InvertZAxis
        {
            get { return (bool)this.GetValue(InvertZAxisProperty); }
            set { this.SetValue(InvertZAxisProperty, value); }
        }

        #region lock property handlers

        /// <summary>
        /// This runs only when the effective value of IsXLocked changes, so with the default of
        /// false the models keep their XAML colours until the first lock. The cast assumes d is
        /// this control. ModifyYLock and ModifyZLock repeat the same steps for their own axes.
        /// </summary>
        private static void ModifyXLock(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            XM60AxisConfigurationControl self = d as XM60AxisConfigurationControl;
            bool isLocked = (bool)e.NewValue;
            if (isLocked)
            {
                // Both the launch and receiver models of the axis are faded, and each gets its own
                // new material.
                ModifyAlpha(self.LaunchX.Content as Model3DGroup, AlphaValue);
                ModifyAlpha(self.ReceiverX.Content as Model3DGroup, AlphaValue);
                self.InvertX.IsEnabled = false;
            }
            else
            {
                // Passing 255 gives full opacity no matter what alpha the model had before it was
                // locked. The RGB is read from the current brush, so a lock followed by an unlock
                // changes only alpha.
                ModifyAlpha(self.LaunchX.Content as Model3DGroup, 255);
                ModifyAlpha(self.ReceiverX.Content as Model3DGroup, 255);
                self.InvertX.IsEnabled = true;
            }
        }

        private static void ModifyYLock(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            XM60AxisConfigurationControl self = d as XM60AxisConfigurationControl;
            bool isLocked = (bool)e.NewValue;
            if (isLocked)
            {
                ModifyAlpha(self.LaunchY.Content as Model3DGroup, AlphaValue);
                ModifyAlpha(self.ReceiverY.Content as Model3DGroup, AlphaValue);
                self.InvertY.IsEnabled = false;
            }
            else
            {
                ModifyAlpha(self.LaunchY.Content as Model3DGroup, 255);
                ModifyAlpha(self.ReceiverY.Content as Model3DGroup, 255);
                self.InvertY.IsEnabled = true;
            }
        }

        private static void ModifyZLock(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            XM60AxisConfigurationControl self = d as XM60AxisConfigurationControl;
            bool isLocked = (bool)e.NewValue;
            if (isLocked)
            {
                ModifyAlpha(self.LaunchZ.Content as Model3DGroup, AlphaValue);
                ModifyAlpha(self.ReceiverZ.Content as Model3DGroup, AlphaValue);
                self.InvertZ.IsEnabled = false;
            }
            else
            {
                ModifyAlpha(self.LaunchZ.Content as Model3DGroup, 255);
                ModifyAlpha(self.ReceiverZ.Content as Model3DGroup, 255);
                self.InvertZ.IsEnabled = true;
            }
        }

        /// <summary>
        /// The group's first child must be a GeometryModel3D whose material is a MaterialGroup, and
        /// that group's first child must be a DiffuseMaterial with a SolidColorBrush. Any other
        /// shape makes one of the as-casts yield null, and the next member access then throws.
        /// </summary>
        private static void ModifyAlpha(Model3DGroup modelGroup, byte alpha)
        {
            GeometryModel3D geometry = modelGroup.Children[0] as GeometryModel3D;

            MaterialGroup materialGroup = geometry.Material as MaterialGroup;
            DiffuseMaterial material = materialGroup.Children[0] as DiffuseMaterial;

            // Create a copy of the brush so Colour animation doesn't
            // affect the original colour for the other Axis.
            SolidColorBrush sourceBrush = material.Brush as SolidColorBrush;
            // Only alpha changes here. For example, a brush of R=200, G=30, B=30, A=255 becomes
            // R=200, G=30, B=30, A=60 when locked.
            Color clr = new Color { R = sourceBrush.Color.R, G = sourceBrush.Color.G, B = sourceBrush.Color.B, A = alpha };
            SolidColorBrush clrBrush = new SolidColorBrush(clr);

            DiffuseMaterial newMaterial = new DiffuseMaterial(clrBrush);
            // Replacing the entry in the group's collection is what updates the rendered model.
            // The material that was there before is dropped on each call.
            materialGroup.Children[0] = newMaterial;
            geometry.Material = materialGroup;
        }
        #endregion

        /// <summary>
        /// Hit-tests the viewport at the click point. Only mesh hits are handled; any other result
        /// casts to null and is ignored.
        /// </summary>
        private void viewport3D1_MouseDown(object sender, MouseButtonEventArgs e)
        {
            // Retrieve the coordinate of the mouse position.
            Point pt = e.GetPosition(this.viewport3D1);

            // Perform the hit test.
            RayMeshGeometry3DHitTestResult hit = VisualTreeHelper.HitTest(this.viewport3D1, pt) as RayMeshGeometry3DHitTestResult;

            // The three checks are independent, but the hit yields a single visual, so at most one
            // axis flips per click. A click on a locked axis's model does nothing.
            if (hit != null)
            {
                if (!IsXLocked)
                {
                    if (hit.VisualHit == this.LaunchX || hit.VisualHit == this.ReceiverX)
                    {
                        this.InvertXAxis = !this.InvertXAxis;
                    }
                }

                if (!IsYLocked)
                {
                    if (hit.VisualHit == this.LaunchY || hit.VisualHit == this.ReceiverY)
                    {
                        this.InvertYAxis = !this.InvertYAxis;
                    }
                }

                if (!IsZLocked)
                {
                    if (hit.VisualHit == this.LaunchZ || hit.VisualHit == this.ReceiverZ)
                    {
                        this.InvertZAxis = !this.InvertZAxis;
                    }
                }
            }
        }

        /// <summary>
        /// The sender must be a Button, and its Tag string picks the axis. A tag other than "X",
        /// "Y" or "Z", including null, matches no case and changes nothing.
        /// </summary>
        private void InvertOrientationClick(object sender, RoutedEventArgs e)
        {
            Button btn = sender as Button;
            string tag = btn.Tag as string;

            switch(tag)
            {
                case "X":
                    this.InvertXAxis = !this.InvertXAxis;
                    break;

                case "Y":
                    this.InvertYAxis = !this.InvertYAxis;
                    break;

                case "Z":
                    this.InvertZAxis = !this.InvertZAxis;
                    break;
            }
        }

        /// <summary>
        /// Each call appends a new rotation about the negative Y axis and animates it from 0 to 90
        /// degrees over half a second with sine easing. Because the group composes all of its
        /// children, rotations add up: two clicks give 180 degrees. A second click during the first
        /// animation runs both at once and still ends at 180.
        /// </summary>
        private void ApplyRotate(object sender, RoutedEventArgs e)
        {
            RotateTransform3D rt = new RotateTransform3D();
            // Starting at angle 0 keeps the appended transform as an identity until the clock
            // drives it, so the scene does not jump before the animation starts.
            AxisAngleRotation3D axisAngleRotation3D = new AxisAngleRotation3D(new Vector3D(0, -1,0), 0);
            rt.Rotation = axisAngleRotation3D;
            (this.Scene.Transform as Transform3DGroup).Children.Add(rt);

            AnimationClock myClock = new DoubleAnimation(0d, 90d, new Duration(TimeSpan.FromSeconds(0.5)))
            {
                EasingFunction = new SineEase { EasingMode = EasingMode.EaseInOut }
            }.CreateClock();
            // With the default HoldEnd fill behavior, the angle stays at 90 once the clock
            // completes, so the rotation persists.
            axisAngleRotation3D.ApplyAnimationClock(AxisAngleRotation3D.AngleProperty, myClock);
        }

        /// <summary>
        /// This works like ApplyRotate but about the negative Z axis. Flips and rotations share one
        /// group, so the order of clicks sets the composed orientation.
        /// </summary>
        private void ApplyFlip(object sender, RoutedEventArgs e)
        {
            RotateTransform3D rt = new RotateTransform3D();
            AxisAngleRotation3D axisAngleRotation3D = new AxisAngleRotation3D(new Vector3D(0, 0, -1), 0);
            rt.Rotation = axisAngleRotation3D;
            (this.Scene.Transform as Transform3DGroup).Children.Add(rt);

            AnimationClock myClock = new DoubleAnimation(0d, 90d, new Duration(TimeSpan.FromSeconds(0.5)))
            { 
                EasingFunction = new SineEase { EasingMode = EasingMode.EaseInOut }
            }.CreateClock();
            axisAngleRotation3D.ApplyAnimationClock(AxisAngleRotation3D.AngleProperty, myClock);
        }

        /// <summary>
        /// Removes every child of the scene's Transform3DGroup, undoing all accumulated rotations
        /// and flips at once. Any clocks still running then drive transforms that are no longer
        /// part of the scene.
        /// </summary>
        private void ClearTransformations(object sender, RoutedEventArgs e)
        {
            (Scene.Transform as Transform3DGroup).Children.Clear();
        }
    }
}
