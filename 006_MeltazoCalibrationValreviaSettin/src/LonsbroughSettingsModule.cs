using Microsoft.Practices.Prism.Modularity;
using Microsoft.Practices.Unity;
using Meltazo.Calibration.Valrevia.Infrastructure;
using Meltazo.Calibration.Valrevia.Infrastructure.Interfaces;
using Meltazo.Calibration.Valrevia.Infrastructure.Library.Services;
using Meltazo.Calibration.Valrevia.Infrastructure.Services;
using Meltazo.Calibration.Valrevia.SettingsModule.ViewModel;

namespace Meltazo.Calibration.Valrevia.SettingsModule
{
  /// <summary>
  /// The module that allows the setting of variables for the test system.
  /// </summary>
  public class LonsbroughSettingsModule : IModule
  {
    /// <summary>
    /// the open file dialog service
    /// </summary>
    private IOpenFileDialogService m_openDlgService;

    /// <summary>
    /// the modal dialog service
    /// </summary>
    private IModalDialogService m_modalDialogService;

    private IUnityContainer m_container;

    /// <summary>
    /// Initializes a new instance of the <see cref="LonsbroughSettingsModule"/> class.
    /// </summary>
    /// <param name="container">The container.</param>
    public LonsbroughSettingsModule(IUnityContainer container)
    {
      m_openDlgService = container.Resolve<IOpenFileDialogService>();
      m_modalDialogService = container.Resolve<IModalDialogService>();
      m_container = container;
    }

    /// <summary>
    /// Shows the settings view.
    /// </summary>
    public void ShowSettingsView(bool firstShowing = false)
    {
      // Open file dialog service filter
      m_openDlgService.Filter = "Images | *.jpg; *.png; *.gif"; // add graphics to open file dialog service so filter can be changed

      var view = m_container.Resolve<IView>("SettingsView");
      // A new view model is built for each showing, so the dialog never keeps state between
      // openings.
      var viewModel = new GlobalSettingsViewModel(firstShowing, m_container);
      view.DataContext = viewModel;
      // The view is passed to the dialog service as a UserControl; a view of any other type
      // reaches it as null.
      m_modalDialogService.ShowDialog(view as System.Windows.Controls.UserControl, true, null);
    }

    /// <summary>
    /// the initialize method isn't used.
    /// </summary>
    public void Initialize()
    {
    }
  }
}
