/*
 * A toggle button whose items live in a context menu that opens below it. XAML children go into
 * Items, which creates the menu on first access. A drop-down part in the template toggles the
 * menu. IsContextMenuOpen stays in step with the menu in both directions, through its change
 * callback and the menu's Opened and Closed events.
 */
using System.ComponentModel;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Controls.Primitives;
using System.Windows.Markup;

namespace Meltazo.Calibration.Valrevia.Presentation.UI
{
    [ContentProperty("Items")]
    [DefaultProperty("Items")]
    public class SplitButton : System.Windows.Controls.Primitives.ToggleButton 
    {
        public static readonly DependencyProperty IsContextMenuOpenProperty
            = DependencyProperty.Register("IsContextMenuOpen", typeof(bool), typeof(SplitButton),
              new FrameworkPropertyMetadata(false, new PropertyChangedCallback(OnIsContextMenuOpenChanged)));

        /// <summary>
        /// The template must give the drop-down ToggleButton this name. Without that part no click
        /// handler is attached, and the menu opens only through IsContextMenuOpen.
        /// </summary>
        const string DROPDOWN_BUTTON_NAME = "DropDown_Button";
        private ToggleButton m_dropDownButton;

        static SplitButton()
        {
            DefaultStyleKeyProperty.OverrideMetadata(typeof(SplitButton), new FrameworkPropertyMetadata(typeof(SplitButton)));
        }

        /// <summary>
        /// Event raised when a new instance of this class is applying a template
        /// </summary>
        public override void OnApplyTemplate()
        {
            base.OnApplyTemplate();

            m_dropDownButton = GetTemplateChild(DROPDOWN_BUTTON_NAME) as ToggleButton;

            if (m_dropDownButton != null)
            {
                m_dropDownButton.Click += m_dropDownButton_Click;
            }
        }

        /// <summary>
        /// Gets or Sets the ContextMenu open status
        /// </summary>
        public bool IsContextMenuOpen
        {
            get { return (bool)GetValue(IsContextMenuOpenProperty); }
            set { SetValue(IsContextMenuOpenProperty, value); }
        }

        private static void OnIsContextMenuOpenChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            SplitButton control = (SplitButton)d;
            control.EnsureContextMenuIsValid();
            // With an empty menu the change is ignored, so IsContextMenuOpen can read true while
            // nothing is shown.
            if (!control.ContextMenu.HasItems)
                return;
            var value = (bool)e.NewValue;

            // The IsOpen checks keep the two directions from looping. The Opened and Closed
            // handlers set this property back, and since the value then already matches, no second
            // change is raised.
            if (value && !control.ContextMenu.IsOpen)
            {
                control.ContextMenu.IsOpen = true;
            }
            else if (!value && control.ContextMenu.IsOpen)
            {
                control.ContextMenu.IsOpen = false;
            }
        }

        /// <summary>
        /// Initiliases new instance of contect menu if none existed previously
        /// </summary>
        private void EnsureContextMenuIsValid()
        {
            if (this.ContextMenu == null)
            {
                this.ContextMenu = new ContextMenu();
                this.ContextMenu.PlacementTarget = this;
                this.ContextMenu.Placement = PlacementMode.Bottom;

                // These handlers update the property when the menu opens or closes by other means,
                // such as clicking elsewhere.
                this.ContextMenu.Opened += (sender, routedEventArgs) => IsContextMenuOpen = true;
                this.ContextMenu.Closed += (sender, routedEventArgs) => IsContextMenuOpen = false;
            }
        }

        /// <summary>
        /// Click event raised when the drop down button is clicked.
        /// Triggers the display of the context menu
        /// </summary>
        void m_dropDownButton_Click(object sender, RoutedEventArgs e)
        {
            EnsureContextMenuIsValid();
            if (this.ContextMenu.HasItems)
            {
                // The state is read from IsContextMenuOpen: a closed menu opens, and an open one
                // closes. The Opened and Closed handlers then update the property.
                this.ContextMenu.IsOpen = !this.IsContextMenuOpen;
            }
        }

        public ItemCollection Items
        {
            get
            {
                // The menu is created here so that items parsed from XAML can be added before any
                // template is applied or any click happens.
                EnsureContextMenuIsValid();
                return this.ContextMenu.Items;
            }
        }
    }
}
