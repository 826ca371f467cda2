/*
 * Holds a positive-side and a negative-side value, each with its position, all kept as strings.
 */
namespace Meltazo.Calibration.Valrevia.TestExplorer.Printing
{
    public class BiDirectionalValuePair
    {
        public string PosValue { get; set; }
        public string NegValue { get; set; }
        public string PosPosition { get; set; }
        public string NegPosition { get; set; }
    }
}
