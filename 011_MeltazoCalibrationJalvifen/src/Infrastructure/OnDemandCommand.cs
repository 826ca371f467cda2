using System;
using System.Collections.Generic;
using System.Diagnostics.CodeAnalysis;
using System.Threading;
using System.Windows.Input;

namespace Meltazo.Calibration.Jalvifen.Infrastructure
{
    /// <summary>
    /// OnDemand Command class that allows custom handling of a command.
    /// <para>Validation and execution handlers can be registered.</para>
    /// </summary>
    public class OnDemandCommand : ICommand
    {
        /// <summary>
        /// Every entry must return true for the command to run; an empty list means always
        /// executable.
        /// </summary>
        private readonly List<Func<bool>> m_canExecuteHandlers;
        private readonly List<Action> m_executeHandlers;
        private readonly SynchronizationContext m_clientContext;
        private readonly EventHandler m_requeryHandler;
        
        /// <summary>
        /// Event that is raised when the CanExecute property changes
        /// </summary>
        #pragma warning disable CA1003 // Use generic event handler instances
        public event EventHandler CanExecuteChanged = (a, b) => { };
        #pragma warning restore CA1003 // Use generic event handler instances

        /// <summary>
        /// Initializes a new instance of the <see cref="OnDemandCommand"/> class.
        /// </summary>
        public OnDemandCommand()
        {
            m_executeHandlers = new List<Action>();
            m_canExecuteHandlers = new List<Func<bool>>();

            // Captures the constructing thread's context for CanExecuteChanged; without one, the
            // plain context's Post runs handlers on the thread pool.
            m_clientContext = SynchronizationContext.Current ?? new SynchronizationContext();
            // Re-raises CanExecuteChanged on every WPF requery suggestion so bindings pick up
            // changed handler results.
            m_requeryHandler = (s, e) => { RaiseCanExecuteChanged(); };
            CommandManager.RequerySuggested += m_requeryHandler;
        }

        /// <summary>
        /// Register a canExecute handler only.
        /// <para>All validation handlers must returns true in order for the command to be executable.</para>
        /// </summary>
        /// <param name="canExecuteHandler">The handler method that verify the validaity of the command to be executed.</param>
        public void Register(Func<bool> canExecuteHandler)
        {
            // Contains uses delegate equality, so registering the same method on the same target
            // twice adds it only once.
            if (!m_canExecuteHandlers.Contains(canExecuteHandler))
            {
                m_canExecuteHandlers.Add(canExecuteHandler);
            }
        }

        /// <summary>
        /// Register pair of canExecute and execute handler.
        /// <para>All validation handlers must returns true in order for the command to be executable.</para>
        /// <para>When the execution handler is invoked, all validation handlers must returns true in order for the command to be executed.</para>
        /// </summary>
        /// <param name="canExecuteHandler">The handler method that verify the validaity of the command to be executed.</param>
        /// <param name="executeHandler">The execution handler method.</param>
        public void Register(Func<bool> canExecuteHandler, Action executeHandler)
        {
            // Each list is deduplicated separately: an execute handler is still added when its
            // validation handler was already registered.
            if (!m_canExecuteHandlers.Contains(canExecuteHandler))
            {
                m_canExecuteHandlers.Add(canExecuteHandler);
            }

            if (!m_executeHandlers.Contains(executeHandler))
            {
                m_executeHandlers.Add(executeHandler);
            }
        }

        /// <summary>
        /// Determines whether the command can be executed.
        /// </summary>
        /// <param name="parameter">Data used by the command action.</param>
        /// <returns>True if the command can be executed, false if not.</returns>
        public bool CanExecute(object parameter)
        {
            // &= does not short-circuit, so every validation handler runs even after one returns
            // false.
            var demand = true;
            foreach (var l_handler in m_canExecuteHandlers)
            {
                demand &= l_handler();
            }

            return demand;
        }

        /// <summary>
        /// Executes the command.
        /// </summary>
        /// <param name="parameter">Data used by the command action.</param>
        public void Execute(object parameter)
        {
            // Throws instead of ignoring the call, so callers must check CanExecute first.
            if (!CanExecute(parameter))
            {
                throw new InvalidOperationException();
            }

            // Handlers run in registration order; an exception stops the ones after it.
            foreach (var l_handler in m_executeHandlers)
            {
                l_handler();
            }
        }

        /// <summary>
        /// Raises the <see cref="CanExecuteChanged"/> event.
        /// </summary>
        [SuppressMessage("Microsoft.Design", "CA1030:UseEventsWhereAppropriate")]
        public void RaiseCanExecuteChanged()
        {
            // Asynchronous: handlers run later on the captured context.
            m_clientContext.Post(x => CanExecuteChanged(this, EventArgs.Empty), null);
        }
    }
}
