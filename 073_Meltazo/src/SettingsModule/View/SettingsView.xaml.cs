/*
 * A WPF user control, reached through IView, that sizes its height once at initialization to the
 * screen's work area less a margin. The result is held within its MinHeight and MaxHeight.
 */
namespace SettingsModule.View
{
    using System;
    using System.Windows;
    using System.Windows.Controls;
    using System.Windows.Controls.Primitives;

    using Meltazo.Calibration.Valrevia.Infrastructure.Interfaces;
    //using Meltazo.Calibration.Valrevia.Infrastructure.UserManagement;

    /// <summary>
    /// Interaction logic for SettingsView.xaml
    /// </summary>
    public partial class SettingsView : UserControl, IView
	{
		public SettingsView()
		{
			InitializeComponent();
		}

		object IView.DataContext { get => DataContext; set => DataContext = value; }

        private void CheckBox_Checked(object sender, RoutedEventArgs e)
        {

        }

        private void UserControl_Initialized(object sender, EventArgs e)
        {
            var sysAvailableHeight = SystemParameters.WorkArea.Height;
            // Leaves 50 units of the work area free, so a work area 1040 high gives 990.
            var adjustedAvailableHeight = sysAvailableHeight - 50;
            var setHeight = adjustedAvailableHeight;
            // Clamps to the control's limits: with MinHeight 600 and MaxHeight 900, 990 becomes
            // 900 and 500 becomes 600. MaxHeight defaults to infinity, so without a set limit the
            // adjusted height stands.
            if(setHeight < this.MinHeight)
            {
                setHeight = this.MinHeight;
            }
            else if(setHeight > this.MaxHeight)
            {
                setHeight = this.MaxHeight;
            }

            // The height is set once here, so later changes to the work area do not resize the
            // control.
            this.Height = setHeight;
        }
    }
}
