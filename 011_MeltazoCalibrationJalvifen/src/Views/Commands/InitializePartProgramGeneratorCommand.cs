using Meltazo.Calibration.Jalvifen.Infrastructure;

namespace Meltazo.Calibration.Jalvifen.Views.Commands
{
    //code for initialising part program generator
    public class InitializePartProgramGeneratorCommand : OnDemandAsyncCommand
    {
    }
}
