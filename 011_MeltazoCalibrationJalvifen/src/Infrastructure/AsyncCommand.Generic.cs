/*
 * Wraps an async delegate as a WPF command that runs it with a cancellation token, exposes the
 * running task through Execution for binding, and refuses to start again until that task
 * completes. ExecuteAsync first resets the nested cancel command, which creates a fresh
 * CancellationTokenSource. It then passes that token to the delegate, wraps the returned task,
 * raises CanExecuteChanged, awaits the wrapper's TaskCompletion and finally marks the cancel
 * command idle. The cancel command is enabled only between those two notifications and only until
 * a cancel is requested. CanExecuteChanged events from both commands are posted to the
 * SynchronizationContext that was current when each object was constructed.
 */
using System;
using System.ComponentModel;
using System.Diagnostics.CodeAnalysis;
using System.Runtime.CompilerServices;
using System.Threading;
using System.Threading.Tasks;
using System.Windows.Input;

namespace Meltazo.Calibration.Jalvifen.Infrastructure
{
    /// <summary>
    /// A command whose sole purpose is to 
    /// relay its functionality to other
    /// objects by invoking delegates. The
    /// default return value for the CanExecute
    /// method is 'true'.
    /// </summary>
    public class AsyncCommand<TResult> : AsyncCommandBase, INotifyPropertyChanged
    {
        /// <summary>
        /// Receives the token of the cancel command's current source, so cancelling through
        /// CancelCommand reaches whatever the delegate passes it to.
        /// </summary>
        private readonly Func<CancellationToken, Task<TResult>> _command;
        /// <summary>
        /// Consulted only after the in-flight check; the single-argument constructor supplies a
        /// predicate that always returns true.
        /// </summary>
        private Func<bool> m_canExecuteMethod;
        private readonly CancelAsyncCommand _cancelCommand;
        private NotifyTaskCompletion<TResult> _execution;

        [SuppressMessage("Microsoft.Design", "CA1006:DoNotNestGenericTypesInMemberSignatures")]
        public AsyncCommand(Func<CancellationToken, Task<TResult>> command)
            : this(command, () => true)
        {
        }

        [SuppressMessage("Microsoft.Design", "CA1006:DoNotNestGenericTypesInMemberSignatures")]
        public AsyncCommand(Func<CancellationToken, Task<TResult>> command, Func<bool> canExecuteMethod)
        {
            _command = command;
            _cancelCommand = new CancelAsyncCommand();
            m_canExecuteMethod = canExecuteMethod;
        }

        public override bool CanExecute(object parameter)
        {
            // While a previous run's task is unfinished the command reports false whatever the
            // predicate says; before the first run Execution is null, so only the predicate
            // decides.
            if (Execution != null && !Execution.IsCompleted)
                return false;

            return m_canExecuteMethod();
        }

        public override async Task ExecuteAsync(object parameter)
        {
            // Must come before _command is invoked so the delegate gets the new source's token
            // rather than the previous, possibly already cancelled, one.
            _cancelCommand.NotifyCommandStarting();
            Execution = new NotifyTaskCompletion<TResult>(_command(_cancelCommand.Token));
            // Raised after Execution is assigned so bound controls re-query CanExecute and see the
            // unfinished task, which makes it return false.
            RaiseCanExecuteChanged();
            await Execution.TaskCompletion;
            // The cancel command is disabled before the main command is re-enabled by the next
            // line.
            _cancelCommand.NotifyCommandFinished();
            RaiseCanExecuteChanged();
        }

        public override ICommand CancelCommand
        {
            get { return _cancelCommand; }
        }

        public NotifyTaskCompletion<TResult> Execution
        {
            get { return _execution; }
            private set
            {
                _execution = value;
                OnPropertyChanged("Execution");
            }
        }

        [SuppressMessage("Microsoft.Design", "CA1030:UseEventsWhereAppropriate")]
        public void RaiseCanExecuteChanged()
        {
            base.RaiseCanExecuteChanged();
        }

        #region INotifyPropertyChanged

        /// <summary>
        /// The empty delegate initializer means OnPropertyChanged can raise the event without a
        /// null check.
        /// </summary>
        public event PropertyChangedEventHandler PropertyChanged = delegate { };

        [SuppressMessage("Microsoft.Design", "CA1026:DefaultParametersShouldNotBeUsed")]
        protected virtual void OnPropertyChanged([CallerMemberName] string propertyName = null)
        {
            PropertyChanged(this, new PropertyChangedEventArgs(propertyName));
        }

        #endregion INotifyPropertyChanged

        #region Nested Classes

        [SuppressMessage("Microsoft.Design", "CA1001:TypesThatOwnDisposableFieldsShouldBeDisposable")]
        private sealed class CancelAsyncCommand : ICommand
        {
            private CancellationTokenSource _cts;
            private bool _commandExecuting;
            private SynchronizationContext m_clientContext;

            public CancelAsyncCommand()
            {
                // Captures the creating thread's context; with none, a plain
                // SynchronizationContext is used, whose Post queues the callback to the thread
                // pool.
                m_clientContext = SynchronizationContext.Current ?? new SynchronizationContext();
            }

            public CancellationToken Token
            {
                get
                {
                    // Before the first start there is no source, so the token is
                    // CancellationToken.None, which can never be cancelled.
                    return _cts == null ? CancellationToken.None : _cts.Token;
                }
            }

            public void NotifyCommandStarting()
            {
                _commandExecuting = true;
                // A new source for every run, so a cancel requested during one run does not carry
                // over into the next.
                _cts = new CancellationTokenSource();
                RaiseCanExecuteChanged();
            }

            public void NotifyCommandFinished()
            {
                _commandExecuting = false;
                RaiseCanExecuteChanged();
            }

            bool ICommand.CanExecute(object parameter)
            {
                // True only while a run is in progress and no cancel has yet been requested;
                // executing this command makes the second condition false.
                return _commandExecuting && !_cts.IsCancellationRequested;
            }

            void ICommand.Execute(object parameter)
            {
                // Only requests cancellation; the running delegate stops only if it observes the
                // token.
                _cts.Cancel();
                RaiseCanExecuteChanged();
            }

            public event EventHandler CanExecuteChanged = delegate { };

            private void RaiseCanExecuteChanged()
            {
                // Posted rather than invoked directly, so handlers run later on the captured
                // context instead of on the caller's thread.
                m_clientContext.Post(x => CanExecuteChanged(this, EventArgs.Empty), null);
            }
        }

        #endregion Nested Classes
    }


}
