/*
 * Holds one row of statistics as eleven settable strings: an index, a target, five run columns and
 * four summary columns. Values arrive already formatted, and the class computes and checks
 * nothing.
 */
namespace Meltazo.Calibration.Valrevia.Meltazo.ViewModels
{
    public class DirStatisticData
    {
        #region Fields (11)

        public string Index { get; set; }

        public string Target { get; set; }

        public string Run1 { get; set; }

        public string Run2 { get; set; }

        public string Run3 { get; set; }

        public string Run4 { get; set; }

        public string Run5 { get; set; }

        public string Mean { get; set; }

        public string StdDeviation { get; set; }

        public string MeanAdd3s { get; set; }

        public string MeanSub3s { get; set; }

        #endregion Fields
    }
}
