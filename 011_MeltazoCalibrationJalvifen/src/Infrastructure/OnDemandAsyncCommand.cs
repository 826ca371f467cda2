/*
 * Command whose async work is supplied after construction: RegisterMethod builds an inner
 * AsyncCommand through AsyncCommandFactory, and this class hands execution, cancellation and the
 * Execution wrapper to it. CanExecute combines three gates: a method must be registered, the inner
 * command's own check must pass (it also fails while a run is unfinished), and every extra
 * predicate added with RegisterCanExecute must return true. Property changes on the inner command
 * are re-raised with this object as sender, so bindings to Execution keep updating. The inner
 * command's CanExecuteChanged is not forwarded; this object raises its own only through
 * RaiseCanExecuteChanged.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Diagnostics.CodeAnalysis;
using System.Threading;
using System.Threading.Tasks;
using System.Windows.Input;

namespace Meltazo.Calibration.Jalvifen.Infrastructure
{
    /// <summary>
    /// An async command for which the function to execute is determine at runtime.
    /// </summary>
    public class OnDemandAsyncCommand : AsyncCommandBase, INotifyPropertyChanged
    {
        /// <summary>
        /// Null until RegisterMethod is first called; CanExecute reports false while it is null.
        /// </summary>
        AsyncCommand m_command;

        public event PropertyChangedEventHandler PropertyChanged = delegate { };

        public void RegisterMethod(Func<CancellationToken, Task> command)
        {
            RegisterMethod(command, () => true);
        }

        public void RegisterMethod(Func<CancellationToken, Task> command, Func<bool> canExecute)
        {
            // Each call replaces the inner command, so CancelCommand and Execution then refer to
            // the new one.
            m_command = AsyncCommandFactory.Create(command, canExecute);
            m_command.PropertyChanged += Command_PropertyChanged;
        }

        private void Command_PropertyChanged(object sender, PropertyChangedEventArgs e)
        {
            // Passes the original event args through unchanged, so subscribers see the inner
            // command's property name, such as Execution.
            PropertyChanged(this, e);
        }

        /// <summary>
        /// Extra predicates are kept across RegisterMethod calls; an equal delegate is stored only
        /// once.
        /// </summary>
        List<Func<bool>> m_canExecuteHandlers = new List<Func<bool>>();

        public void RegisterCanExecute(Func<bool> canExecuteHandler)
        {
            if (!m_canExecuteHandlers.Contains(canExecuteHandler))
            {
                m_canExecuteHandlers.Add(canExecuteHandler);
            }
        }

        public override bool CanExecute(object parameter)
        {
            // Do not allow execute if the command function is not registered.
            if (m_command == null)
            {
                return false;
            }

            // Default to the embedded AsyncCommand.
            if (m_command.CanExecute(parameter) == false)
            {
                return false;
            }

            // Allow extra can execute methods to be registered.
            foreach (Func<bool> methodExecute in m_canExecuteHandlers)
            {
                if (methodExecute() == false)
                {
                    return false;
                }
            }

            // Assume if we get here everything was OK.
            return true;
        }

        public override Task ExecuteAsync(object parameter)
        {
            return m_command.ExecuteAsync(parameter);
        }

        public override ICommand CancelCommand
        {
          get
          {
                return m_command.CancelCommand;
            }
        }

        [SuppressMessage("Microsoft.Design", "CA1030:UseEventsWhereAppropriate")]
        public void RaiseCanExecuteChanged()
        {
            base.RaiseCanExecuteChanged();
        }

        public NotifyTaskCompletion<object> Execution
        {
            get
            {
                return m_command.Execution;
            }
        }
    }
}
