using Meltazo.Calibration.Jalvifen.Infrastructure;

namespace Meltazo.Calibration.Jalvifen.Views.Commands
{
    // code for command to determine if navigation to align processing step is possible

    public class CanNavigateToAlignCommand : BoolEvaluationCommand
    {
        /// <summary>
        /// Carries no behaviour of its own; everything comes from BoolEvaluationCommand.
        /// </summary>
        public CanNavigateToAlignCommand() { }
    }
}
