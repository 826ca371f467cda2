/*
 * Adapts delegates that return a plain Task to the generic command by wrapping each in an async
 * lambda that awaits it and returns null, so the result held in Execution is always null.
 */
using System;
using System.Diagnostics.CodeAnalysis;
using System.Runtime.CompilerServices;
using System.Threading;
using System.Threading.Tasks;

namespace Meltazo.Calibration.Jalvifen.Infrastructure
{
    /// <summary>
    /// An async command whose <see cref="AsyncCommandBase.ExecuteAsync"/> method simply calls a func and awaits the result
    /// </summary>
    public class AsyncCommand : AsyncCommand<object>
    {
        public AsyncCommand(Func<Task> command)
            : this(command, () => true)
        {
        }

        /// <summary>
        /// The token supplied by the base command is discarded here, so the wrapped delegate cannot
        /// observe cancellation.
        /// </summary>
        public AsyncCommand(Func<Task> command, Func<bool> canExecuteMethod)
            : base(async _ =>
            {
                await command();
                return null;
            }, canExecuteMethod)
        {
        }

        /// <summary>
        /// This overload forwards the token, so the cancel command can reach the wrapped delegate.
        /// </summary>
        public AsyncCommand(Func<CancellationToken, Task> command, Func<bool> canExecuteMethod)
            : base(async (token) =>
            {
                await command(token);
                return null;
            }, canExecuteMethod)
        {
        }

    }
}
