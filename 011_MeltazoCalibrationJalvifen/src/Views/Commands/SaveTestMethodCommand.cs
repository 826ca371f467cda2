using Meltazo.Calibration.Jalvifen.Infrastructure;

namespace Meltazo.Calibration.Jalvifen.Views.Commands
{
    //code for saving test method
    public class SaveTestMethodCommand : OnDemandAsyncCommand{
    }
}
