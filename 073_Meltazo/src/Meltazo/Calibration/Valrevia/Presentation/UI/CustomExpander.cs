using System.Windows;
using System.Windows.Controls;
using System.Windows.Controls.Primitives;

namespace Meltazo.Calibration.Valrevia.Presentation.UI
{
    /// <summary>A custom expander for the side panel</summary>
    public class CustomExpander : Expander
    {
        private const string TOGGLE_BUTTON_NAME = "ExpanderToggle";
        private const string STACKPANEL_NAME = "InnerStackPanel";

        private ToggleButton m_toggleButton;
        private StackPanel m_stackPanel;

        /// <summary>Expand ratio property</summary>
        public static readonly DependencyProperty ExpandRatioProperty =
            DependencyProperty.Register("ExpandRatio",
            typeof(double), typeof(CustomExpander), new PropertyMetadata(0.0));

        /// <summary>ExpandCornerRadius property</summary>
        public static readonly DependencyProperty ExpanderCornerRadiusProperty =
            DependencyProperty.Register("ExpanderCornerRadius",
            typeof(double), typeof(CustomExpander), new PropertyMetadata(0.0));

        /// <summary>
        /// Constructor for project side panel expander
        /// </summary>
        static CustomExpander()
        {
            // Without this override the control would keep the base Expander style and never load
            // the template that holds the named parts.
            DefaultStyleKeyProperty.OverrideMetadata(typeof(CustomExpander), new FrameworkPropertyMetadata(typeof(CustomExpander)));
        }

        /// <summary>
        /// Gets or Sets the ExpandRatio property
        /// </summary>
        public double ExpandRatio
        {
            get { return (double)GetValue(ExpandRatioProperty); }
            set { SetValue(ExpandRatioProperty, value); }
        }

        /// <summary>
        /// Gets or Sets the corner radius
        /// </summary>
        public double ExpanderCornerRadius
        {
            get { return (double)GetValue(ExpanderCornerRadiusProperty); }
            set { SetValue(ExpanderCornerRadiusProperty, value); }
        }

        /// <summary>
        /// Apply control template
        /// </summary>
        public override void OnApplyTemplate()
        {
            base.OnApplyTemplate();

            // Register to the size changed event to allow for the 
            // visibility of the toggle button to be changed when 
            // the header string is empty
            m_toggleButton = GetTemplateChild(TOGGLE_BUTTON_NAME) as ToggleButton;
            // Either part may be missing from a custom template; the null checks below allow for
            // that.
            m_stackPanel = GetTemplateChild(STACKPANEL_NAME) as StackPanel;
            // OnApplyTemplate can run more than once, and each run adds this handler again.
            this.SizeChanged += CustomExpanderSizeChanged;

            // Only a header that is exactly the empty string hides the toggle here; a null header
            // does not.
            if (m_stackPanel != null && m_toggleButton != null && object.Equals(this.Header, string.Empty))
            {
                m_toggleButton.Visibility = Visibility.Collapsed;
            }
        }

        /// <summary>
        /// Event raised when the size for the Sidepanel has changed
        /// </summary>
        private void CustomExpanderSizeChanged(object sender, SizeChangedEventArgs e)
        {
            // The toggle is looked up in OnApplyTemplate, so size changes before that, or with a
            // template lacking it, are ignored.
            if (m_toggleButton == null)
                return;

            // A header that is not a string counts as present. The toggle is only ever
            // collapsed, never shown again.
            if (this.Header == null || object.Equals(this.Header, string.Empty))
            {
                m_toggleButton.Visibility = Visibility.Collapsed;
            }
        }
    }
}
