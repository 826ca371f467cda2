using System;
using System.Windows.Input;
using Meltazo.Calibration.Jalvifen.Services;

namespace Meltazo.Calibration.Jalvifen.Views.Commands
{
    // code for accessing the about dialog

    public class ShowAboutDialogCommand : ICommand
    {
        /// <summary>
        /// The about view is shown entirely by this service; the command only forwards to it.
        /// </summary>
        readonly IInteractionService m_interaction;

        /// <summary>
        /// Initializes a new instance of the <see cref="ShowAboutDialogCommand"/> class, 
        /// given the interaction service to use.
        /// </summary>
        /// <param name="interaction">The interaction service.</param>
        /// <exception cref="ArgumentNullException">Thrown if parameter <paramref name="interaction"/> is null.</exception>
        public ShowAboutDialogCommand(IInteractionService interaction)
        {
            // Checked here so a null fails at construction rather than on first click.
            if (interaction == null)
            { throw new ArgumentNullException("interaction"); }

            m_interaction = interaction;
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
            // About is always available, even during a test.
            return true;
        }

        /// <summary>
        /// Perform the command's function.
        /// </summary>
        /// <param name="parameter">Command argument</param>
        public void Execute(object parameter)
        {
            // Whether this blocks depends on how the interaction service shows the view.
            m_interaction.ShowAboutView();
        }

        #endregion
    }
}
