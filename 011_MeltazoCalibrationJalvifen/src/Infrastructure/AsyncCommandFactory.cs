using System;
using System.Diagnostics.CodeAnalysis;
using System.Runtime.CompilerServices;
using System.Threading;
using System.Threading.Tasks;

namespace Meltazo.Calibration.Jalvifen.Infrastructure
{
    /// <summary>
    /// Builds AsyncCommand instances; the overloads differ by whether the delegate gets a token and
    /// whether it returns a result.
    /// </summary>
    public static class AsyncCommandFactory
    {
        /// <summary>Creates a command that is asynchronous but does not support cancellation</summary>
        /// <param name="command">The async function this command should call in its <see cref="AsyncCommand{TResult}.ExecuteAsync"/> method</param>
        /// <returns>The <see cref="AsyncCommandBase"/></returns>
        public static AsyncCommand Create(Func<Task> command)
        {
            return new AsyncCommand(command);
        }

        /// <summary>Creates a command that is asynchronous but does not support cancellation</summary>
        /// <param name="command">The async function this command should call in its <see cref="AsyncCommand{TResult}.ExecuteAsync"/> method</param>
        /// <param name="canExecute">A function that determines whether this command can be executed</param>
        /// <returns>The <see cref="AsyncCommandBase"/></returns>
        public static AsyncCommand Create(Func<Task> command, Func<bool> canExecute)
        {
            return new AsyncCommand(command, canExecute);
        }

        /// <summary>Creates a command that is asynchronous and returns a result, but does not support cancellation</summary>
        /// <param name="command">The async function this command should call in its <see cref="AsyncCommand{TResult}.ExecuteAsync"/> method</param>
        /// <typeparam name="TResult">The return type of the asynchronous operation</typeparam>
        /// <returns></returns>
        [SuppressMessage("Microsoft.Design", "CA1006:DoNotNestGenericTypesInMemberSignatures")]
        public static AsyncCommand<TResult> Create<TResult>(Func<Task<TResult>> command)
        {
            // The token is dropped here, so the CancelCommand of the result has no effect on the
            // work.
            return new AsyncCommand<TResult>(_ => command());
        }

        /// <summary>Creates a command that is asynchronous and supports cancellation, but does not return</summary>
        /// <param name="command">The async function this command should call in its <see cref="AsyncCommand{TResult}.ExecuteAsync"/> method</param>
        /// <param name="canExecute">A function that determines whether this command can be executed</param>
        /// <returns>The <see cref="AsyncCommandBase"/></returns>
        /// <remarks>If you need to call a cancellable method that returns something, use <see cref="Create{TResult}(System.Func{System.Threading.CancellationToken,System.Threading.Tasks.Task{TResult}})"/></remarks>
        public static AsyncCommand Create(Func<CancellationToken, Task> command, Func<bool> canExecute)
        {
            return new AsyncCommand(command, canExecute);
        }

        /// <summary>Creates a command that is asynchronous and supports cancellation, but does not return</summary>
        /// <param name="command">The async function this command should call in its <see cref="AsyncCommand{TResult}.ExecuteAsync"/> method</param>
        /// <remarks>Use if you need to call an asynchronous method that returns nothing</remarks>
        /// <returns></returns>
        public static AsyncCommand<object> Create(Func<CancellationToken, Task> command)
        {
            // Same as Create(command, canExecute) with no guard, but typed as
            // AsyncCommand<object>.
            return new AsyncCommand<object>(async (token) =>
            {
                await command(token);
                return null;
            });
        }

        /// <summary>Creates a command that is asynchronous, supports cancellation and returns a result</summary>
        /// <param name="command">The async function this command should call in its <see cref="AsyncCommand{TResult}.ExecuteAsync"/> method</param>
        /// <typeparam name="TResult">The return type of the asynchronous operation</typeparam>
        /// <returns></returns>
        [SuppressMessage("Microsoft.Design", "CA1006:DoNotNestGenericTypesInMemberSignatures")]
        public static AsyncCommand<TResult> Create<TResult>(Func<CancellationToken, Task<TResult>> command)
        {
            return new AsyncCommand<TResult>(command);
        }
    }
}
