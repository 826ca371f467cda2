/*
 * A parameterless command that takes all its behaviour from OnDemandCommand and adds no logic of
 * its own.
 */
using Meltazo.Calibration.Jalvifen.Infrastructure;

namespace Meltazo.Calibration.Jalvifen.Views.Commands
{
    //code for generating part program
    public class GeneratePartProgramCommand : OnDemandCommand
    {
        public GeneratePartProgramCommand()
        { }
    }
}
