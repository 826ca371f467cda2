/*
 * Contract for showing a busy message, then closing the indicator.
 */
namespace Meltazo.Calibration.Valrevia.Infrastructure.Interfaces
{
    public interface IBusyWindowIndicator
    {
        void ShowBusy(string message);
        void Close();
    }
}
