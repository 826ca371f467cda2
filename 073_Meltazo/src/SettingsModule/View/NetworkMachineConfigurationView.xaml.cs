/*
 * A WPF user control built from XAML whose data context a caller can set through IView instead of
 * through this class.
 */
namespace SettingsModule.View
{
    using System.Windows;
    using System.Windows.Controls;

    using Meltazo.Calibration.Valrevia.Infrastructure.Interfaces;

    /// <summary>
    /// Interaction logic for NetworkMachineConfigurationView.xaml
    /// </summary>
    public partial class NetworkMachineConfigurationView : UserControl, IView
	{
		public NetworkMachineConfigurationView()
		{
			InitializeComponent();
		}

		/// <summary>
		/// Reads and writes the control's own DataContext, so a value set here also reaches the
		/// XAML bindings.
		/// </summary>
		object IView.DataContext { get => DataContext; set => DataContext = value; }
   }
}
