using System.Windows;
using System.Windows.Controls;

namespace Meltazo.Calibration.Jalvifen.Views.Controls
{
    /// <summary>
    /// Interaction logic for XM60OtherSettingsTab.xaml
    /// </summary>
    public partial class XM60OtherSettingsTab : UserControl
    {
        #region Constructors

        /// <summary>
        /// Initializes a new instance of the XM60OtherSettingsTab class.
        /// </summary>
        public XM60OtherSettingsTab()
        {
            // No code-behind logic; all content and bindings come from the XAML.
            InitializeComponent();
        }
        #endregion
    }
}
