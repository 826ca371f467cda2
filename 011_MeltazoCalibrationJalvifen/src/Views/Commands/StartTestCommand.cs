using Meltazo.Calibration.Jalvifen.Infrastructure;

namespace Meltazo.Calibration.Jalvifen.Views.Commands
{
    //code for StartTestCommand
    public class StartTestCommand : OnDemandAsyncCommand{
    }
}
