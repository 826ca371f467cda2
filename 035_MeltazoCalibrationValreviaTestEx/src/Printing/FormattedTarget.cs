/*
 * Pairs a target number with its position text for printing.
 */
namespace Meltazo.Calibration.Valrevia.TestExplorer.Printing
{
    public class FormattedTarget
    {
        public int Number { get; set; }
        public string Position{ get; set; }
    }
}
