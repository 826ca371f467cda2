/*
 * An ICommand built from parameterless delegates that ignore the command parameter. It raises
 * CanExecuteChanged through the synchronization context of the thread that built it. It raises the
 * event again whenever the WPF CommandManager suggests a requery.
 */
namespace CustomMBA
{
    using System;
    using System.Diagnostics.CodeAnalysis;
    using System.Threading;
    using System.Windows.Input;

    public class StrongRefDelegateCommand : ICommand
    {
        private Func<object, bool> m_canExecuteMethod;
        private Action<object> m_executeMethod;
        private SynchronizationContext m_clientContext;
        /// <summary>
        /// Kept in a field so the handler stays strongly referenced, since
        /// CommandManager.RequerySuggested holds its handlers only weakly.
        /// </summary>
        private EventHandler m_requeryHandler;

        public StrongRefDelegateCommand(Action executeMethod) : this(executeMethod, () => true) { }

        /// <summary>
        /// Starts with an empty handler so invoking it never finds null.
        /// </summary>
        public event EventHandler CanExecuteChanged = (c, e) => { };

        public StrongRefDelegateCommand(Action executeMethod, Func<bool> canExecuteMethod)
        {
            if (executeMethod == null)
                throw new ArgumentNullException("executeMethod");
            if (canExecuteMethod == null)
                throw new ArgumentNullException("canExecuteMethod");

            m_executeMethod = (o) => executeMethod();
            m_canExecuteMethod = (o) => canExecuteMethod();
            // With no current context, a plain SynchronizationContext is used, which posts to the
            // thread pool.
            m_clientContext = SynchronizationContext.Current ?? new SynchronizationContext();
            m_requeryHandler = (s, e) => RaiseCanExecuteChanged();
            CommandManager.RequerySuggested += m_requeryHandler;
        }

        public bool CanExecute(object parameter)
        {
            // A null predicate counts as executable, though both constructors set one.
            return m_canExecuteMethod == null || m_canExecuteMethod(parameter);
        }

        public void Execute(object parameter)
        {
            // Throws instead of silently doing nothing when the command cannot run.
            if (!CanExecute(parameter))
                throw new InvalidOperationException();
            m_executeMethod(parameter);
        }

        [SuppressMessage("Microsoft.Design", "CA1030:UseEventsWhereAppropriate")]
        public void RaiseCanExecuteChanged()
        {
            // Posted rather than sent, so handlers run later on the captured context even when
            // this is called from another thread.
            m_clientContext.Post(x => CanExecuteChanged(this, EventArgs.Empty), null);
        }
    }
}
