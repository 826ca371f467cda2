using System;
using System.Windows.Input;

namespace Meltazo.Calibration.Valrevia.Installer.Bootstrapper.ViewModels
{
    /// <summary>
    /// Delegate Commands
    /// Command binding is a nice way to connect UI events to ViewModel Actions because it keeps our code decoupled. 
    /// </summary>
    class DelegateCommand : ICommand
    {
        #region Fields

        readonly Func<bool> m_canExecuteHandler;
        readonly Action m_executeHandler;

        #endregion

        #region Constructors

        /// <summary>
        /// Initializes a new instance of the <see cref="DelegateCommand"/> class.
        /// </summary>
        /// <param name="executeHandler">The execute handler.</param>
        public DelegateCommand(Action executeHandler)
        {
            this.m_executeHandler = executeHandler;
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="DelegateCommand"/> class.
        /// </summary>
        /// <param name="executeHandler">The execute handler.</param>
        /// <param name="canExecuteHandler">The can execute handler.</param>
        public DelegateCommand(Action executeHandler, Func<bool> canExecuteHandler)
        {
            this.m_executeHandler = executeHandler;
            this.m_canExecuteHandler = canExecuteHandler;
        }
        #endregion

        #region Interface

        #region Events

        /// <summary>
        /// Occurs when [can execute changed].
        /// </summary>
        public event EventHandler CanExecuteChanged = (d, e) => { };
        #endregion

        #region Public Methods

        /// <summary>
        /// Defines the method that determines whether the command can execute in its current state.
        /// </summary>
        /// <param name="parameter">Data used by the command.  If the command does not require data to be passed, this object can be set to null.</param>
        /// <returns>
        /// true if this command can be executed; otherwise, false.
        /// </returns>
        public bool CanExecute(object parameter)
        {
            // With no predicate supplied, the command can always run.
            return this.m_canExecuteHandler == null || this.m_canExecuteHandler();
        }

        /// <summary>
        /// Defines the method to be called when the command is invoked.
        /// </summary>
        /// <param name="parameter">Data used by the command.  If the command does not require data to be passed, this object can be set to null.</param>
        public void Execute(object parameter)
        {
            // The command parameter is ignored, and a null handler throws when the command runs.
            this.m_executeHandler();
        }

        /// <summary>
        /// Raises the can execute changed.
        /// </summary>
        public void RaiseCanExecuteChanged()
        {
            // The empty default handler lets this be raised when there are no subscribers.
            this.CanExecuteChanged(this, EventArgs.Empty);
        }
        #endregion
        #endregion
    }
}
