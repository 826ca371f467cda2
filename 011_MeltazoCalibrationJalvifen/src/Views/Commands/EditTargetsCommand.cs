using Meltazo.Calibration.Jalvifen.Infrastructure;

namespace Meltazo.Calibration.Jalvifen.Views.Commands
{
    //code for enabling editing of targets
    public class EditTargetsCommand : OnDemandCommand
    {
        /// <summary>
        /// Carries no behaviour of its own; everything comes from OnDemandCommand.
        /// </summary>
        public EditTargetsCommand() {}
    }
}
