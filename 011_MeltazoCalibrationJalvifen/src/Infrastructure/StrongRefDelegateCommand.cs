using System;
using System.Diagnostics.CodeAnalysis;
using System.Threading;
using System.Windows.Input;

namespace Meltazo.Calibration.Jalvifen.Infrastructure
{
    /// <summary>
    /// Represents a ICommand that can be directly used in UIElement.Command and Binding.
    /// <para>This command supports view model to implement functions directly without the overhead of implementing a class for each command.</para>
    /// </summary>
    public class StrongRefDelegateCommand : ICommand
    {
        /// <summary>
        /// Set only by the four-argument constructor; the other overloads wrap their delegates in
        /// lambdas before reaching it.
        /// </summary>
        private readonly Func<object, bool> m_canExecuteMethod;
        private readonly Action<object> m_executeMethod;
        private readonly SynchronizationContext m_clientContext;
        private readonly EventHandler m_requeryHandler;

        /// <summary>
        /// Initializes a new instance of the <see cref="StrongRefDelegateCommand"/> class.
        /// <para>The command can always be executed.</para>
        /// </summary>
        /// <param name="executeMethod">Action to be executed.</param>
        public StrongRefDelegateCommand(Action executeMethod)
            : this(executeMethod, () => true)
        {
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="StrongRefDelegateCommand"/> class.
        /// </summary>
        /// <param name="executeMethod">Action to be executed.</param>
        /// <param name="canExecuteMethod">Function that determines whether the command action can be executed or not.</param>
        public StrongRefDelegateCommand(Action executeMethod, Func<bool> canExecuteMethod)
            : this((o) => executeMethod(), (o) => canExecuteMethod())
        {
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="StrongRefDelegateCommand"/> class.
        /// <para>The command can always be executed.</para>
        /// </summary>
        /// <param name="executeMethod">Action to be executed.</param>
        public StrongRefDelegateCommand(Action<object> executeMethod)
            : this((o) => executeMethod(o), (o) => true)
        {
        }

        /// <summary>
        /// Occurs when changes occur that affect whether or not the command should execute.
        /// </summary>
#pragma warning disable CA1003 // Use generic event handler instances
        public event EventHandler CanExecuteChanged = (a, b) => { };
#pragma warning restore CA1003 // Use generic event handler instances

        /// <summary>
        /// Initializes a new instance of the <see cref="StrongRefDelegateCommand"/> class.
        /// </summary>
        /// <param name="executeMethod">Action to be executed.</param>
        /// <param name="canExecuteMethod">Function that determines whether the command action can be executed or not.</param>
        /// <exception cref="ArgumentNullException">When one or more required arguments are null.</exception>
        public StrongRefDelegateCommand(Action<object> executeMethod, Func<object, bool> canExecuteMethod)
        {
            // Only this overload's arguments are checked; a null passed to a shorter overload is
            // wrapped in a non-null lambda and fails only when called.
            Guard.ArgumentNotNull(executeMethod, "executeMethod");
            Guard.ArgumentNotNull(canExecuteMethod, "canExecuteMethod");

            m_executeMethod = executeMethod;
            m_canExecuteMethod = canExecuteMethod;

            // Captures the constructing thread's context so CanExecuteChanged reaches WPF on that
            // thread; without one, the plain context's Post queues to the thread pool.
            m_clientContext = SynchronizationContext.Current ?? new SynchronizationContext();

            // Re-raises CanExecuteChanged whenever WPF suggests a requery, so bound controls
            // re-evaluate CanExecute without explicit calls.
            m_requeryHandler = (s, e) => { RaiseCanExecuteChanged(); };
            CommandManager.RequerySuggested += m_requeryHandler;
        }

        /// <summary>
        /// Determines whether the command can be executed.
        /// </summary>
        /// <param name="parameter">Data used by the command action.</param>
        /// <returns>True if the command can be executed, false if not.</returns>
        public bool CanExecute(object parameter)
        {
            return m_canExecuteMethod == null || m_canExecuteMethod(parameter);
        }

        /// <summary>
        /// Executes the command.
        /// </summary>
        /// <param name="parameter">Data used by the command action.</param>
        public void Execute(object parameter)
        {
            // Direct callers must check CanExecute first; a disabled command throws here rather
            // than being ignored.
            if (!CanExecute(parameter))
            {
                throw new InvalidOperationException();
            }

            m_executeMethod(parameter);
        }

        /// <summary>
        /// Raises the <see cref="CanExecuteChanged"/> event.
        /// </summary>
        [SuppressMessage("Microsoft.Design", "CA1030:UseEventsWhereAppropriate")]
        public void RaiseCanExecuteChanged()
        {
            // Post is asynchronous, so handlers run later on the captured context, not before this
            // method returns. The empty default handler means the invocation never meets a null
            // event.
            m_clientContext.Post(x => CanExecuteChanged(this, EventArgs.Empty), null);
        }
    }
}
