/*
 * Holds one row of the statistics table as preformatted strings: a target, five run values, their
 * mean, standard deviation, and the mean plus and minus three standard deviations.
 */
namespace Meltazo.Calibration.Valrevia.Vdi3341.Printing
{
   /// <summary>
   /// Mathematical data class for storing statistical values
   /// </summary>
   public class StatsData
   {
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
   }
}
