using Meltazo.Calibration.Jalvifen.Infrastructure;

namespace Meltazo.Calibration.Jalvifen.Views.Commands
{
    // code for command which determines if navigation between test layout nodes is possible

    public class CanNavigateBetweenTestLayoutNodesCommand : BoolEvaluationCommand
    {
        /// <summary>
        /// Carries no behaviour of its own; everything comes from BoolEvaluationCommand.
        /// </summary>
        public CanNavigateBetweenTestLayoutNodesCommand() { }
    }
}
