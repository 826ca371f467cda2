/*
 * Applies one process-wide ConfigureAwait choice to awaited tasks. ContinuesOnCapturedContext
 * defaults to false, so awaits through these helpers resume off the captured context unless it is
 * set to true.
 */
using System.Diagnostics.CodeAnalysis;
using System.Runtime.CompilerServices;
using System.Threading.Tasks;

namespace Meltazo.Calibration
{
    public static class TaskExtensions
    {
        public static bool ContinuesOnCapturedContext
        {
            get;
            set;
        }

        [SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods", MessageId = "0")]
        public static ConfiguredTaskAwaitable<TResult> ConfigureAwaitWithDefault<TResult>(this Task<TResult> task)
        {
            // A null task throws ArgumentNullException named "task" before ConfigureAwait is
            // reached.
            Guard.ArgumentNotNull(task, "task");
            return task.ConfigureAwait(ContinuesOnCapturedContext);
        }

        [SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods", MessageId = "0")]
        public static ConfiguredTaskAwaitable ConfigureAwaitWithDefault(this Task task)
        {
            Guard.ArgumentNotNull(task, "task");
            return task.ConfigureAwait(ContinuesOnCapturedContext);
        }
    }
}
