/*
 * A WPF user control that builds its content from XAML and lets a caller assign its view model
 * through IView without naming this class.
 */
namespace SettingsModule.View
{
    using System.Windows;
    using System.Windows.Controls;

	using Meltazo.Calibration.Valrevia.Infrastructure.Interfaces;
	//using SettingsModule.ViewModel;

    /// <summary>
    /// Interaction logic for DeleteMachineConfigurationView.xaml
    /// </summary>
	public partial class DeleteMachineConfigurationView : UserControl, IView
	{
		public DeleteMachineConfigurationView()
		{
			this.InitializeComponent();
		}

		/// <summary>
		/// The explicit IView property reads and writes the inherited DataContext, so both names
		/// hold one value.
		/// </summary>
		object IView.DataContext { get => DataContext; set => DataContext = value; }
    }
}
