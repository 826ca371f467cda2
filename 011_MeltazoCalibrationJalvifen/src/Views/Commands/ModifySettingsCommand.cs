using System;
using System.Windows.Input;
using Microsoft.Practices.Unity;
using Meltazo.Calibration.Jalvifen.ViewModels;

using Meltazo.Calibration.Jalvifen.Infrastructure;

namespace Meltazo.Calibration.Jalvifen.Views.Commands
{
    // code for accessing the modify settings window

    public class ModifySettingsCommand : ICommand
    {
        /// <summary>
        /// A single view model instance is kept for the life of the command and reused each time
        /// the dialog opens.
        /// </summary>
        readonly ModifySettingsViewModel m_modifySettingsViewModel;
        readonly IUnityContainer m_container;

        /// <summary>
        /// Initializes a new instance of the <see cref="ModifySettingsCommand"/> class, 
        /// given the ViewModel and container to use.
        /// </summary>
        /// <param name="settingsViewModel">The settings view model.</param>
        /// <param name="container">The container.</param>
        /// <exception cref="ArgumentNullException">
        /// Thrown if the <paramref name="settingsViewModel" /> parameter is null or
        /// Thrown if the <paramref name="container" /> parameter is null.
        /// </exception>
        public ModifySettingsCommand(ModifySettingsViewModel settingsViewModel, IUnityContainer container)
        {
            // Both dependencies are checked at construction so Execute never has to.
            if (settingsViewModel == null)
            { throw new ArgumentNullException("settingsViewModel"); }

            if (container == null)
            { throw new ArgumentNullException("container"); }

            m_modifySettingsViewModel = settingsViewModel;
            m_container = container;
        }

        #region ICommand Members

        /// <summary>
        /// Notification indicating Commands CanExecute may have changed.
        /// </summary>
        public event EventHandler CanExecuteChanged=(a, b) => { };

        /// <summary>
        /// Determine whether the Command can execute per its current state.
        /// </summary>
        /// <param name="parameter">Command argument</param>
        /// <returns>True if command can execute.</returns>
        public bool CanExecute(object parameter)
        {
            // Settings stay available at all times, including while a test runs.
            return true;
        }

        /// <summary>
        /// Perform the command's function.
        /// </summary>
        /// <param name="parameter">Command argument</param>
        public void Execute(object parameter)
        {
            // Save the current settings in the modify settings view model
            m_modifySettingsViewModel.InitialiseCurrentUnitPreferences();

            // The current window is set to the owner of the dialog window.
            if (System.Windows.Application.Current != null)
            {
                // Each Execute resolves the view from the container, which decides whether it is a
                // new instance.
                ModifySettingsView dialog = m_container.Resolve<ModifySettingsView>();
                // Owned by the main window so it centres on it and stays in front of it.
                dialog.Owner = System.Windows.Application.Current.MainWindow;
                dialog.WindowStartupLocation = System.Windows.WindowStartupLocation.CenterOwner;

                // Modal; Execute returns only after the dialog closes, and its result is ignored.
                dialog.ShowDialog();
            }
        }

        #endregion
    }
}
