/*
 * Ties the quick search field to an expander's state. While the expander is open the field is
 * disabled, and collapsing the expander enables it again. Unlike the other views here, this
 * control does not implement IView.
 */
using System.Windows;
using System.Windows.Controls;
using Meltazo.Calibration.Valrevia.Infrastructure;
using Meltazo.Calibration.Valrevia.Infrastructure.Entities;
using Meltazo.Calibration.Valrevia.Infrastructure.Interfaces;
//using Meltazo.Calibration.Valrevia.Presentation.UI.BusinessLogic;


namespace Meltazo.Calibration.Valrevia.Presentation.UI.Views
{
    /// <summary>
    /// Interaction logic for AdvancedSearch.xaml
    /// </summary>
    public partial class AdvancedSearch : UserControl
    {
        public AdvancedSearch()
        {
            this.InitializeComponent();
        }

        private void Expander_Expanded(object sender, RoutedEventArgs e)
        {
            this.QuickSearchField.IsEnabled = false;
        }

        /// <summary>
        /// Re-enabling on collapse keeps the field's state matched to the expander's last
        /// transition.
        /// </summary>
        private void Expander_Collapsed(object sender, RoutedEventArgs e)
        {
            this.QuickSearchField.IsEnabled = true;
        }
    }
}
