using System.Threading;
using System.Threading.Tasks;

namespace Meltazo.Calibration
{
    /// <summary>
    /// Test double. The milliseconds are ignored, and the task completes only when Complete is
    /// called or the next Delay starts.
    /// </summary>
    public class TestableDelay : IDelay
    {
        private TaskCompletionSource<object> m_tcs;

        public Task Delay(int milliseconds)
        {
            // This delay doesn't support concurrency.
            // This is a bit cheesey, it may be better to fail if the previous call hasn't been completed.
            if (m_tcs != null)
            {
                // Completes the previous delay first, so its awaiter is not left waiting forever.
                Complete();
            }

            m_tcs = new TaskCompletionSource<object>();
            return m_tcs.Task;
        }

        public void Complete()
        {
            if (m_tcs == null)
            {
                return;
            }

            // It's possible that complete will be called to force completion of an outstanding task.
            // Here we use Interlocked to make sure that we aren't racing against the call we're trying to unblock.
            var tcs = Interlocked.Exchange(ref m_tcs, null);
            if (tcs != null)
            {
                // TrySetResult does not throw if the task is already done. Continuations may run
                // synchronously on the thread calling Complete.
                tcs.TrySetResult(null);
            }
        }
    }
}
