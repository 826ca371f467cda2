using System.ComponentModel;
using System.Threading.Tasks;

namespace Meltazo.Calibration.Jalvifen.Infrastructure
{
    /// <summary>
    /// Watches a task and raises property changes when it completes; TaskCompletion completes
    /// whether the task succeeds, fails or is cancelled.
    /// </summary>
    public sealed class NotifyTaskCompletion<TResult> : INotifyPropertyChanged
    {
        public NotifyTaskCompletion(Task<TResult> task)
        {
            Task = task;
            TaskCompletion = WatchTaskAsync(task);
        }

        public Task<TResult> Task { get; private set; }

        public Task TaskCompletion { get; private set; }

        public bool IsCompleted { get { return Task.IsCompleted; } }

        public TResult Result { get { return Task.Status == TaskStatus.RanToCompletion ? Task.Result : default(TResult); } }

        public event PropertyChangedEventHandler PropertyChanged = delegate { };

        private async Task WatchTaskAsync(Task task)
        {
            try
            {
                await task;
            }
            catch
            {
            }
            PropertyChanged(this, new PropertyChangedEventArgs("IsCompleted"));
            PropertyChanged(this, new PropertyChangedEventArgs("Result"));
        }
    }
}
