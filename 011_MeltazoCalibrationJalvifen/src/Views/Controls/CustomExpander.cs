using System.Windows;
using System.Windows.Controls;
using System.Windows.Controls.Primitives;
using System.Diagnostics.CodeAnalysis;

namespace Meltazo.Calibration.Jalvifen.Views.Controls
{
    /// <summary>
    /// Custom expander with additional dependency properties.
    /// </summary>
    public class CustomExpander : Expander
    {
        #region Members
        private const string TOGGLE_BUTTON_NAME = "ExpanderToggle";
        private const string STACKPANEL_NAME = "InnerStackPanel";
      
        private ToggleButton m_toggleButton;
        private StackPanel m_stackPanel;
        #endregion

        #region Constructor
        [SuppressMessage("Microsoft.Performance", "CA1810:InitializeReferenceTypeStaticFieldsInline")]
        static CustomExpander()
        {
            DefaultStyleKeyProperty.OverrideMetadata(typeof(CustomExpander), new FrameworkPropertyMetadata(typeof(CustomExpander)));
        }
        #endregion

        #region Dependency properties
        public static readonly DependencyProperty ExpandRatioProperty = DependencyProperty.Register("ExpandRatio", typeof(double), typeof(CustomExpander), new PropertyMetadata(0d));
        public static readonly DependencyProperty ExpanderCornerRadiusProperty = DependencyProperty.Register("ExpanderCornerRadius", typeof(double), typeof(CustomExpander), new PropertyMetadata(0d));
        #endregion

        #region Properties
        public double ExpandRatio
        {
            get { return (double)GetValue(ExpandRatioProperty); }
            set { SetValue(ExpandRatioProperty, value); }
        }

        public double ExpanderCornerRadius
        {
            get { return (double)GetValue(ExpanderCornerRadiusProperty); }
            set { SetValue(ExpanderCornerRadiusProperty, value); }
        }
        #endregion

        #region Methods
        /// <summary>
        /// On Apply template.
        /// </summary>
        public override void OnApplyTemplate()
        {
            base.OnApplyTemplate();

            // Either part may be missing from a replaced template; both lookups then return null
            // and the checks below skip the header handling.
            m_toggleButton = GetTemplateChild(TOGGLE_BUTTON_NAME) as ToggleButton;
            m_stackPanel = GetTemplateChild(STACKPANEL_NAME) as StackPanel;

            // This runs on every template application, so the same handler can be attached more
            // than once.
            this.SizeChanged += new SizeChangedEventHandler(CustomExpanderSizeChanged);

            if (m_stackPanel != null && m_toggleButton != null)
            {
                // Only an empty string header collapses the button here; a null header leaves it
                // visible until the size handler runs.
                if (Equals(Header, string.Empty))
                    m_toggleButton.Visibility = Visibility.Collapsed;
            }
        }
 
        /// <summary>
        /// Collapse the toggle button when the header is empty.
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void CustomExpanderSizeChanged(object sender, SizeChangedEventArgs e)
        {
            // if toggle button hasn't been stored then there is no need to continue. This is due to not being able to access
            // template child items.
            if (m_toggleButton == null)
                return;

            // if header is empty then collapse the toggle button.
            if (Header == null || Equals(Header, string.Empty))
                m_toggleButton.Visibility = Visibility.Collapsed;
        }
        #endregion
    }
}
