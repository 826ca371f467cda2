using Meltazo.Calibration.Jalvifen.Infrastructure;

namespace Meltazo.Calibration.Jalvifen.Views.Commands
{
    // code for command to determine if navigation to capture is possible 

    public class CanNavigateToCaptureCommand : BoolEvaluationCommand
    {
        /// <summary>
        /// Carries no behaviour of its own; everything comes from BoolEvaluationCommand.
        /// </summary>
        public CanNavigateToCaptureCommand() { }
    }
}
