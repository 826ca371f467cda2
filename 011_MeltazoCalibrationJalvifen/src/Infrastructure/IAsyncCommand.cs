/*
 * Extends ICommand with an awaitable execution and a separate command for cancelling it.
 */
using System.Threading.Tasks;
using System.Windows.Input;

namespace Meltazo.Calibration.Jalvifen.Infrastructure
{
    using System.Threading.Tasks;
    using System.Windows.Input;

    public interface IAsyncCommand : ICommand
    {
        Task ExecuteAsync(object parameter);

        ICommand CancelCommand { get; }
    }
}
