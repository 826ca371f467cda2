using System;
using System.Diagnostics.CodeAnalysis;
using System.Runtime.CompilerServices;
using System.Threading;
using System.Threading.Tasks;
using System.Windows.Input;

namespace Meltazo.Calibration.Jalvifen.Infrastructure
{
    /// <summary>
    /// Base class for commands that execute asynchronously.
    /// </summary>
    public abstract class AsyncCommandBase : IAsyncCommand
    {
        private SynchronizationContext m_clientContext;


        /// <summary>
        /// Executes the command by awaiting <see cref="ExecuteAsync"/>
        /// </summary>
        /// <param name="parameter"></param>
        public async void Execute(object parameter)
        {
            await ExecuteAsync(parameter);
        }

        /// <summary>
        /// Determines whether this instance can execute the specified parameter.
        /// </summary>
        /// <param name="parameter">The parameter.</param>
        /// <returns>
        ///   <c>true</c> if this instance can execute the specified parameter; otherwise, <c>false</c>.
        /// </returns>
        public abstract bool CanExecute(object parameter);

        public event EventHandler CanExecuteChanged = delegate { };

        /// <summary>
        /// Executes the command asynchronously
        /// </summary>
        /// <param name="parameter">The parameter.</param>
        public abstract Task ExecuteAsync(object parameter);

        /// <summary>Gets a command that will attempt to cancel this command's execution by cancelling this command's <see cref="CancellationToken"/></summary>
        public abstract ICommand CancelCommand { get; }


        protected AsyncCommandBase()
        {
            // Takes the context of the thread that builds the command; build on the UI thread so
            // CanExecuteChanged reaches WPF there.
            m_clientContext = SynchronizationContext.Current ?? new SynchronizationContext();
        }

        [SuppressMessage("Microsoft.Design", "CA1030:UseEventsWhereAppropriate")]
        protected void RaiseCanExecuteChanged()
        {
            // Posted rather than called, so it may be raised from a worker thread and handlers
            // still run on the captured context.
            m_clientContext.Post(x => CanExecuteChanged(this, EventArgs.Empty), null);
        }
    }
}
